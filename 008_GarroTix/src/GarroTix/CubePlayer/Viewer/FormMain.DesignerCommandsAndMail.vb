' Routes designer commands and mail requests from the main window to whichever document is active
' in the docking manager. DesignerCommandDispatcher matches a command string by prefix and
' forwards it to the row, column, filter or measure data source of the active query designer form,
' or to this form's own menu handlers. It often prefixes the members string with the command
' first. DesignerCommandCheck reports whether such a designer form is active and marks its results
' table as being in designer mode. The send-mail handlers pick the active form by its exact type
' and ask it for one or more files to attach, or for an MDX query, its text, before handing them
' to OutlookMail. MailFromAnyWhere mails a path given by the caller, IsSendMailEnabled sets which
' mail menus are usable for the active document, and the tooltip handler toggles and stores the
' tooltip setting.
#Region " Imports "


Imports C1.C1Preview
Imports C1.Win.C1FlexGrid

Imports GarroTix.CubePlayer.CPDesigner
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.CubePlayer.KPIDesigner

Imports GarroTix.Common.AlphaImageList

Imports GarroTix.Lib.BusinessLayer.AbcBusinessLayer

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Filter

Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.AdomdControlBase

Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdParser
Imports GarroTix.Forms.MSOlap80.AdomdParser

Imports Microsoft.AnalysisServices

Imports GarroTix.Common.Tooltips
Imports C1.Win.C1Input
Imports System.IO
Imports GarroTix.Common.Errors
Imports GarroTix.Controls.MSOlap80.AdomdControlBase.MesaggeBox.frmMesageBox
Imports MicrosoftAnalysisServer2000Interop = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

#End Region

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormMain
        Inherits MainFormBase
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, GarroTix.Orion.Applications.IApplication

        '------------------------------------------------------------------------------------------------------------------------
        ' General menus
        '------------------------------------------------------------------------------------------------------------------------

        Public Sub DesignerCommandDispatcher(ByVal sender As System.Object, ByVal e As System.EventArgs, _
                                                    Optional ByVal MyCommand As String = "", _
                                                    Optional ByVal MyHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing, _
                                                    Optional ByVal MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing, _
                                                    Optional ByVal MyMember As Object = Nothing, _
                                                    Optional ByVal MyMemberA As Microsoft.AnalysisServices.AdomdClient.Member = Nothing, _
                                                    Optional ByVal MyMembersAsString As String = "", _
                                                    Optional ByVal MyDDLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing, _
                                                    Optional ByVal MySource As String = "", _
                                                    Optional ByVal FunctionType As String = "", _
                                                    Optional ByVal Measure1 As Object = Nothing, _
                                                    Optional ByVal Measure2 As Object = Nothing)

            ' MyCommand picks the branch by prefix, MySource ("Row" or "Col") picks the axis data
            ' source, and MyMembersAsString is the payload handed on; the other optional arguments
            ' are read only by the branches that need them.
            Me.Refresh()

            Dim MyName As String = ""
            Dim MyFileName As String = ""
            Dim MyFileLocation As String = ""
            Dim MyAdoOjbect As String = ""
            Dim MyObject As String = ""

            Try

                ' With no active document there is nothing to send a command to, so the dispatcher
                ' returns without doing anything.
                If Me.DockingManager.ActiveDocument Is Nothing Then
                    Return
                End If

                ' Both casts assume the active document is a FormQueryDesignerSource; for any
                ' other document type CType throws and the Catch at the end ends the dispatch with
                ' nothing done. DesignerCommandCheck tests for the same form type.
                Dim tempQueryDesigner As QueryDesigner = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).QueryDesigner
                Dim tempForm As FormQueryDesignerSource = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)

                ' Commands are matched with StartsWith, so text after the prefix is kept and
                ' passed on in MyCommand. These set functions prefix the payload with the full
                ' command and four bars, e.g. "Order" with "[Date].[Year]" becomes
                ' "Order||||[Date].[Year]". They go to the row data source whatever MySource
                ' holds.
                If MyCommand.StartsWith("IsolateTopCount") Or MyCommand.StartsWith("IsolateBottomCount") Or MyCommand.StartsWith("IsolateTopPercent") Or MyCommand.StartsWith("IsolateBottomPercent") Then

                    MyMembersAsString = MyCommand & "||||" & MyMembersAsString
                    tempForm.RowDataSource.OnMenuCreateSetFunction_External(sender, Nothing, MyCommand, MyMembersAsString)
                    Return
                ElseIf MyCommand.StartsWith("Hierarchize") Then

                    MyMembersAsString = MyCommand & "||||" & MyMembersAsString
                    tempForm.RowDataSource.OnMenuCreateSetFunction_External(sender, Nothing, MyCommand, MyMembersAsString)
                    Return

                ElseIf MyCommand.StartsWith("Order") Then

                    MyMembersAsString = MyCommand & "||||" & MyMembersAsString
                    tempForm.RowDataSource.OnMenuCreateSetFunction_External(sender, Nothing, MyCommand, MyMembersAsString)
                    Return

                ElseIf MyCommand.StartsWith("IsolateMax") Then

                    ' IsolateMax and IsolateMin pass the payload unchanged, without the command
                    ' prefix that the set functions above add.
                    tempForm.RowDataSource.OnMenuCreateSetFunction_External(sender, Nothing, MyCommand, MyMembersAsString)
                    Return

                ElseIf MyCommand.StartsWith("IsolateMin") Then

                    tempForm.RowDataSource.OnMenuCreateSetFunction_External(sender, Nothing, MyCommand, MyMembersAsString)
                    Return

                ElseIf MyCommand.StartsWith("PushToFilter") Then

                    ' PushToFilter uses a two-bar prefix instead of four. MyObject tells the data
                    ' source which member argument to read: "Ado" when the AdomdClient member is
                    ' set (it wins if both are set), "Object" when only MyMember is set. With
                    ' neither set, the command is dropped before any data source is called.
                    MyMembersAsString = "PushToFilter||" & MyMembersAsString
                    If Not MyMemberA Is Nothing Then
                        MyObject = "Ado"
                    Else
                        If Not MyMember Is Nothing Then
                            MyObject = "Object"
                        Else
                            Return
                        End If
                    End If
                    ' A MySource other than "Row" or "Col" reaches neither call, so the command
                    ' has no effect.
                    If MySource = "Row" Then
                        tempForm.RowDataSource.OnMenuPushToFilter_External(sender, Nothing, MyMembersAsString, MyObject, MyMember, MyMemberA)
                    ElseIf MySource = "Col" Then
                        tempForm.ColumnDataSource.OnMenuPushToFilter_External(sender, Nothing, MyMembersAsString, MyObject, MyMember, MyMemberA)
                    End If
                    Return

                Else
                    ' Only commands not handled above reach this Else, which is the only way into
                    ' the second chain below; FunctionType becomes MyObject, which the AddFilter
                    ' branch forwards to the filter data source.
                    MyObject = FunctionType
                End If

                ' AddFilter and ReplaceFilter go through the same call, and the command name
                ' itself is not passed on, only the payload, MyObject and the two member
                ' arguments.
                If MyCommand.StartsWith("AddFilter") Or MyCommand.StartsWith("ReplaceFilter") Then
                    tempForm.FilterDataSource.OnMenuAddFilter_External(sender, Nothing, MyMembersAsString, MyObject, MyMember, MyMemberA)
                    Return

                ElseIf MyCommand.StartsWith("RemoveFilter") Then
                    tempForm.FilterDataSource.OnMenuDeleteFilter_External(sender, Nothing, MyMembersAsString)
                    Return

                ElseIf MyCommand.StartsWith("RemoveMoreMeasures") Then
                    ' The "More" and "One" measure variants reach the same two measure data source
                    ' calls; only the payload string tells which measures are meant.
                    tempForm.MeasureDataSource.OnMenuDelete_External(sender, Nothing, MyMembersAsString)
                    Return

                ElseIf MyCommand.StartsWith("IsolateMoreMeasures") Then
                    tempForm.MeasureDataSource.OnMenuIsolateMeasure_External(sender, Nothing, MyMembersAsString)
                    Return

                ElseIf MyCommand.StartsWith("RemoveOneMeasure") Then
                    tempForm.MeasureDataSource.OnMenuDelete_External(sender, Nothing, MyMembersAsString)
                    Return

                ElseIf MyCommand.StartsWith("IsolateOneMeasure") Then
                    tempForm.MeasureDataSource.OnMenuIsolateMeasure_External(sender, Nothing, MyMembersAsString)
                    Return

                ElseIf MyCommand.StartsWith("MeasuresRemove") Then

                    ' These commands ignore MySource and the payload and call this form's own
                    ' handlers directly, with Me as sender and no event arguments.
                    menuTGSClearMeasures_Click(Me, Nothing)
                    Return

                ElseIf MyCommand.StartsWith("NonEmptyColumn") Then

                    OnMenuTGSDiscardEmptyColumns(Me, Nothing)
                    Return

                ElseIf MyCommand.StartsWith("NonEmptyRow") Then

                    OnMenuTGSDiscardEmptyRows(Me, Nothing)
                    Return

                ElseIf MyCommand.StartsWith("MoveMeasuresToRow") Then

                    OnMenuTGSMeasureInRow(Me, Nothing)
                    Return

                ElseIf MyCommand.StartsWith("MoveMeasuresToColumn") Then

                    OnMenuTGSMeasureInColumn(Me, Nothing)
                    Return

                ElseIf MyCommand.StartsWith("CellProperties") Then

                    ' The result table's Cell properties runs the ribbon's Designer > Cell Properties.
                    OnMenuCellProperties(Me, Nothing)
                    Return

                ElseIf MyCommand.StartsWith("MoveH") Then

                    ' MoveH swaps axes: a row hierarchy moves to columns and a column hierarchy
                    ' moves to rows, each handled by the data source the hierarchy leaves.
                    If MySource = "Row" Then
                        tempForm.RowDataSource.OnMenuMoveDimensionToColumns_External(sender, Nothing, MyMembersAsString)
                    ElseIf MySource = "Col" Then
                        tempForm.ColumnDataSource.OnMenuMoveDimensionToRows_External(sender, Nothing, MyMembersAsString)
                    End If
                    Return

                ElseIf MyCommand.StartsWith("HierarchyRemove") Then

                    ' HierarchyRemove deletes from the axis named by MySource; any other source
                    ' value does nothing.
                    If MySource = "Row" Then
                        tempForm.RowDataSource.OnMenuDelete_External(sender, Nothing, MyMembersAsString)
                    ElseIf MySource = "Col" Then
                        tempForm.ColumnDataSource.OnMenuDelete_External(sender, Nothing, MyMembersAsString)
                    End If
                    Return

                ElseIf MyCommand.StartsWith("HierarchyMove") Then

                    ' FunctionType is prefixed with two bars, so the "[Measures]" test below
                    ' searches FunctionType as well as the members. When the text names the
                    ' measures, both axes use the same measure data source call. Otherwise the row
                    ' or column data source handles the move.
                    MyMembersAsString = FunctionType & "||" & MyMembersAsString
                    If MySource = "Row" AndAlso MyMembersAsString.Contains("[Measures]") Then
                        tempForm.MeasureDataSource.OnToolButtonOrganizeDimensions_External(sender, Nothing, MyMembersAsString, "")
                    ElseIf MySource = "Col" AndAlso MyMembersAsString.Contains("[Measures]") Then
                        tempForm.MeasureDataSource.OnToolButtonOrganizeDimensions_External(sender, Nothing, MyMembersAsString, "")
                    ElseIf MySource = "Row" AndAlso Not MyMembersAsString.Contains("[Measures]") Then
                        tempForm.RowDataSource.OnMenuMoveUp_External(sender, Nothing, MyMembersAsString)
                    ElseIf MySource = "Col" AndAlso Not MyMembersAsString.Contains("[Measures]") Then
                        tempForm.ColumnDataSource.OnMenuMoveUp_External(sender, Nothing, MyMembersAsString)
                    End If
                    Return

                Else
                    ' Any other command is treated as a dimension function built from the
                    ' hierarchy, level, drill-down level and member arguments. Unlike the branches
                    ' above, every source other than "Row", including "Col" and an empty string,
                    ' goes to the column data source.
                    If MySource = "Row" Then
                        tempForm.RowDataSource.OnMenuExternal_CreateDimFunction(Me, Nothing, MyCommand, MyHierarchy, MyLevel, MyDDLevel, MyMembersAsString, MyMember, MyMemberA, FunctionType)
                    Else
                        tempForm.ColumnDataSource.OnMenuExternal_CreateDimFunction(Me, Nothing, MyCommand, MyHierarchy, MyLevel, MyDDLevel, MyMembersAsString, MyMember, MyMemberA, FunctionType)
                    End If
                End If

                ' Reached only after the final Else above, since every other branch returns.
                MyObject = ""


            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Returns True only when the active document's form is exactly FormQueryDesignerSource and
        ''' its Tag is set; a subclass fails the GetType Is test. On success it also sets
        ''' IsItDesigner on the form's results table source, so calling this check changes that
        ''' table's state. The cast requires that source to be a CubePlayerTableSource.
        ''' </summary>
        Public Function DesignerCommandCheck() As Boolean

            If Me.DockingManager.ActiveDocument Is Nothing Then
                Return False
            End If

            ' A form with no Tag counts as not usable; the mail handlers and IsSendMailEnabled
            ' apply the same test.
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Return False
            End If

            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) Then

                CType(CType(Me.DockingManager.ActiveDocument.DockHandler.Form, FormQueryDesignerSource).CubePlayerResultsTableSource, CubePlayerTableSource).IsItDesigner = True

                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Mails a file chosen by the caller rather than one exported by the active document. An
        ''' empty path or a path with no file on disk sends nothing, and the early Exit Sub also
        ''' skips the closing Refresh. Errors from FileInfo or OutlookMail are shown in a message
        ''' box rather than passed to the caller.
        ''' </summary>
        Public Sub MailFromAnyWhere(ByVal sender As System.Object, ByVal e As System.EventArgs, _
                                                    Optional ByVal FileNameAndLocation As String = "")

            Me.Refresh()

            Dim MyName As String = ""
            Dim MyFileName As String = ""
            Dim MyFileLocation As String = ""
            Try

                If FileNameAndLocation = "" Then
                    Exit Sub
                End If

                ' FileInfo accepts a path to a file that does not exist, so Exists is what filters
                ' out paths with nothing behind them.
                Dim tempFile As New FileInfo(FileNameAndLocation)
                If tempFile.Exists Then
                    OutlookMail.SendMail(tempFile)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Me.Refresh()

        End Sub

        ''' <summary>
        ''' Mails an export of the active document. Each supported form type provides its own file
        ''' through GetMailFile. The ABC analysis may send several attachments in one message, and
        ''' the MDX query form sends its query text. Both of those leave before the shared
        ''' single-file code at the end.
        ''' </summary>
        Private Sub OnMenuFileSendMail(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileSendMail.Click

            Me.Refresh()

            Dim MyName As String = ""
            Dim MyFileName As String = ""
            Dim MyFileLocation As String = ""
            Try
                If Me.DockingManager.ActiveDocument Is Nothing Then
                    Exit Sub
                End If

                If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Exit Sub
                End If

                ' IsExcel is always True, so each "IsExcel = (...)" test reduces to the exact type
                ' comparison in the parentheses. The first matching type wins, and any other type
                ' ends the handler with no mail.
                Dim IsExcel As Boolean = True

                If IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).GetMailFile(MyName)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).GetMailFile(MyName)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).GetMailFile(MyName)

                    ' BOF (26.09.2008)
                    ' ReportTable
                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).GetMailFile(MyName)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).GetMailFile(MyName)


                    ' BOF (08.08.2011) [WI11846] Send mail AB
                    ' Send mail for the ABC Analysis
                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)) Then

                    ' With the ABC table panel present, up to four files are collected: the
                    ' general mail file plus the ABC, expected and found files. Each is appended
                    ' only if its path is not empty and the file exists; if only the first and
                    ' third exist, the array ends with two entries at indices 0 and 1.
                    Dim MyMainFubject As String
                    Dim MyListOFAttachmentsFileNames() As System.IO.FileInfo

                    Dim HasABCTable As Boolean = CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).IsABCTablePanelPresent()

                    If (HasABCTable) Then

                        ' MyMainFubject starts empty, is passed to GetMailFile, and is then given
                        ' to SendMail together with the attachments.
                        MyMainFubject = ""
                        MyListOFAttachmentsFileNames = Nothing
                        MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).GetMailFile(MyMainFubject)
                        If Not (MyFileLocation = "") Then
                            Dim tempAttachment As New FileInfo(MyFileLocation)

                            If tempAttachment.Exists Then
                                ' The first existing file creates a one-element array; each later
                                ' one grows it by one with ReDim Preserve, keeping the earlier
                                ' entries, and is stored at the new upper bound.
                                If MyListOFAttachmentsFileNames Is Nothing Then
                                    ReDim MyListOFAttachmentsFileNames(0)
                                Else
                                    ReDim Preserve MyListOFAttachmentsFileNames(MyListOFAttachmentsFileNames.GetUpperBound(0) + 1)
                                End If

                                MyListOFAttachmentsFileNames(MyListOFAttachmentsFileNames.GetUpperBound(0)) = tempAttachment
                            End If
                        End If

                        ' Both variables are reset before the next request, so each of the four
                        ' requests starts from empty values.
                        MyFileLocation = ""
                        MyFileName = ""
                        MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).GetMailFileABC(MyFileName)

                        If Not (MyFileLocation = "") Then
                            Dim tempAttachment As New FileInfo(MyFileLocation)

                            If tempAttachment.Exists Then
                                If MyListOFAttachmentsFileNames Is Nothing Then
                                    ReDim MyListOFAttachmentsFileNames(0)
                                Else
                                    ReDim Preserve MyListOFAttachmentsFileNames(MyListOFAttachmentsFileNames.GetUpperBound(0) + 1)
                                End If

                                MyListOFAttachmentsFileNames(MyListOFAttachmentsFileNames.GetUpperBound(0)) = tempAttachment
                            End If
                        End If

                        MyFileLocation = ""
                        MyFileName = ""
                        MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).GetMailFileABCExpected(MyFileName)

                        If Not (MyFileLocation = "") Then
                            Dim tempAttachment As New FileInfo(MyFileLocation)

                            If tempAttachment.Exists Then
                                If MyListOFAttachmentsFileNames Is Nothing Then
                                    ReDim MyListOFAttachmentsFileNames(0)
                                Else
                                    ReDim Preserve MyListOFAttachmentsFileNames(MyListOFAttachmentsFileNames.GetUpperBound(0) + 1)
                                End If

                                MyListOFAttachmentsFileNames(MyListOFAttachmentsFileNames.GetUpperBound(0)) = tempAttachment
                            End If
                        End If

                        MyFileLocation = ""
                        MyFileName = ""
                        MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).GetMailFileABCFound(MyFileName)

                        If Not (MyFileLocation = "") Then
                            Dim tempAttachment As New FileInfo(MyFileLocation)

                            If tempAttachment.Exists Then
                                If MyListOFAttachmentsFileNames Is Nothing Then
                                    ReDim MyListOFAttachmentsFileNames(0)
                                Else
                                    ReDim Preserve MyListOFAttachmentsFileNames(MyListOFAttachmentsFileNames.GetUpperBound(0) + 1)
                                End If

                                MyListOFAttachmentsFileNames(MyListOFAttachmentsFileNames.GetUpperBound(0)) = tempAttachment
                            End If
                        End If

                        ' When no file existed, nothing is mailed. Otherwise all collected files
                        ' go out in one message, and the handler ends here rather than in the
                        ' single-file code below.
                        If MyListOFAttachmentsFileNames Is Nothing Then
                            Exit Sub
                        ElseIf MyListOFAttachmentsFileNames.Length <= 0 Then
                            Exit Sub
                        End If

                        OutlookMail.SendMail(MyMainFubject, MyListOFAttachmentsFileNames)
                        Exit Sub
                    Else
                        ' Without the ABC table panel, the designer falls back to a single file,
                        ' which the shared code at the end mails.
                        MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).GetMailFile(MyName)
                    End If
                    ' EOF (08.08.2011) [WI11846]

                    ' EOF (26.09.2008)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)) Then

                    ' The MDX query is mailed as its item name and trimmed command text, not as a
                    ' file. When QueryEditor is Nothing nothing is sent, and in both cases the
                    ' handler ends here.
                    MyName = ""
                    If Not CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).QueryEditor Is Nothing Then
                        MyName = CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).QueryEditor.ItemName
                        Dim MyMDXCommand As String = ""

                        MyMDXCommand = CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).MdxQueryEditor.MdxCommand.Trim

                        OutlookMail.SendMail(MyName, MyMDXCommand)
                    End If

                    Exit Sub
                Else
                    Exit Sub
                End If

                ' An empty path from the form ends the handler without mail; a path to an existing
                ' file is attached and sent.
                If MyFileLocation = "" Then
                    Exit Sub
                End If

                Dim tempFile As New FileInfo(MyFileLocation)

                If tempFile.Exists Then
                    OutlookMail.SendMail(tempFile)
                End If

            Catch ex As Exception
                ' Any exception in the chain, such as a failed cast or a failure in a form's
                ' export, is shown to the user, and the closing Refresh still runs after it.
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Me.Refresh()

        End Sub

        ''' <summary>
        ''' Same flow as OnMenuFileSendMail, but each form is asked for GetMailExcelFile, and the
        ''' subtotals table and ABC analysis each send a single file. The MDX query form has no
        ''' branch here, so it ends the handler without mail.
        ''' </summary>
        Private Sub OnMenuFileSendMailExcel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileSendMailExcel.Click

            Me.Refresh()

            Dim MyName As String = ""
            Dim MyFileName As String = ""
            Dim MyFileLocation As String = ""
            Try
                If Me.DockingManager.ActiveDocument Is Nothing Then
                    Exit Sub
                End If

                If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Exit Sub
                End If

                Dim IsExcel As Boolean = True

                If IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).GetMailExcelFile(MyName)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).GetMailExcelFile(MyName)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).GetMailExcelFile(MyName)

                    ' BOF (26.09.2008)
                    ' ReportTable
                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).GetMailExcelFile(MyName)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).GetMailExcelFile(MyName)

                    ' Subtotals
                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryTableSubtotals1)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryTableSubtotals1).GetMailExcelFile(MyName)

                    ' EOF (26.09.2008)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).GetMailExcelFile(MyName)

                Else
                    Exit Sub
                End If

                If MyFileLocation = "" Then
                    Exit Sub
                End If

                Dim tempFile As New FileInfo(MyFileLocation)

                If tempFile.Exists Then
                    OutlookMail.SendMail(tempFile)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Me.Refresh()

        End Sub
#Region "Send Mail Report Server"
        ''' <summary>
        ''' Same flow again using GetMailReportFile, which is requested from the dashboard, designer
        ''' and results forms.
        ''' </summary>
        Private Sub OnMenuFileSendMailReportServer(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileSendMailReportServer.Click

            Me.Refresh()

            Dim MyName As String = ""
            Dim MyFileName As String = ""
            Dim MyFileLocation As String = ""
            Try
                If Me.DockingManager.ActiveDocument Is Nothing Then
                    Exit Sub
                End If

                If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Exit Sub
                End If

                Dim IsExcel As Boolean = True

                If IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).GetMailReportFile(MyName)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).GetMailReportFile(MyName)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)) Then
                    MyFileLocation = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).GetMailReportFile(MyName)

                    ' BOF (26.09.2008)
                    ' ReportTable
                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)) Then

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)) Then

                    ' Subtotals
                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryTableSubtotals1)) Then

                    ' EOF (26.09.2008)

                ElseIf IsExcel = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)) Then

                Else
                    Exit Sub
                End If

                If MyFileLocation = "" Then
                    Exit Sub
                End If

                Dim tempFile As New FileInfo(MyFileLocation)

                If tempFile.Exists Then
                    OutlookMail.SendMail(tempFile)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Me.Refresh()

        End Sub
#End Region
        ''' <summary>
        ''' Sets the enabled state of the mail menus for the active document and returns whether
        ''' mailing applies to it. Both main items start enabled, so a missing document, an untagged
        ''' form or the start page return False with them still enabled. In those cases
        ''' MenuFileSendMailReportServer keeps whatever state it had before.
        ''' </summary>
        Private Function IsSendMailEnabled() As Boolean

            MenuFileSendMail.Enabled = True
            MenuFileSendMailExcel.Enabled = True

            If Me.DockingManager.ActiveDocument Is Nothing Then
                Return False
            End If

            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Return False
            End If

            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormStartPage) Then
                MenuFileSendMail.Enabled = True
                Return False
            End If

            ' Print, drill-through and context-print documents disable only the main mail item;
            ' the Excel item keeps the enabled state set above.
            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryPrintSource) Then
                MenuFileSendMail.Enabled = False
                Return False
            End If

            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDrillThrough) Then
                MenuFileSendMail.Enabled = False
                Return False
            End If

            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(QueryContextPrintSource) Then
                MenuFileSendMail.Enabled = False
                Return False
            End If

            ' The subtotals and MDX forms carry on after disabling one item each. This matches the
            ' handlers: the subtotals table has no branch in OnMenuFileSendMail, and the MDX form
            ' has none in the Excel handler.
            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryTableSubtotals1) Then
                MenuFileSendMail.Enabled = False
            End If

            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then
                MenuFileSendMailExcel.Enabled = False
            End If

            ' BOF (08.08.2011) [WI11846] Send mail AB
            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner) Then
                ' The ABC designer's Excel item follows whether its table panel is present, the
                ' same test the main mail handler uses to choose between several attachments and
                ' one file.
                MenuFileSendMailExcel.Enabled = CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).IsABCTablePanelPresent()
            End If
            ' EOF (08.08.2011) [WI11846]
            MenuFileSendMailReportServer.Enabled = IsExporttoReportServerEnabled()
            ' Reached for every tagged document that is not one of the four types returning False
            ' above, after the report server item has been set.
            Return True

        End Function

        Private Sub OnMenuViewToolTips(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewToolTips.Click

            ' The flag is flipped, shown on the toggle button and copied into mvarCPConfiguration
            ' so the configuration holds the same choice.
            ShowToolTip = Not ShowToolTip

            MenuViewToolTips.Pressed = ShowToolTip
            mvarCPConfiguration.ShowToolTip = ShowToolTip

            ' The message combines a resource line for the new state with a common third line; the
            ' trailing spaces and vbCrLf pad and separate the lines shown in the message box.
            Dim tooltipsMsg As String = ""
            If ShowToolTip Then
                tooltipsMsg &= My.Resources.CubePlayerLocalization.Z00051_TOOLTIPS_1 & "           " & vbCrLf
            Else
                tooltipsMsg &= My.Resources.CubePlayerLocalization.Z00051_TOOLTIPS_2 & "           " & vbCrLf
            End If

            tooltipsMsg &= My.Resources.CubePlayerLocalization.Z00051_TOOLTIPS_3 & "     " & vbCrLf

            MessageBox.Show(tooltipsMsg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Sub

    End Class

End Namespace
