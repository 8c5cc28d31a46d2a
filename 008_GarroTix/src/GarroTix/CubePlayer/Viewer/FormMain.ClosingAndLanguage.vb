' Closes the documents tied to a removed dashboard panel, static report or query static report,
' and runs the main window's one-time setup on first activation: skin, ribbon state, UI language,
' and files passed on the command line. Closing asks for confirmation unless ShutDownNOMessage is
' set; when closing goes ahead, the docking layout and Quick Access Toolbar items are saved.
' Dropping a file or Outlook attachment either pastes it into an MDX query editor or opens it
' through ExternalCall. The drop handler uses the path that the drag-over handler stored in
' mvarFormatString, so a drop depends on a drag-over having run first. Language changes all go
' through the five localization handlers, which update mvarSelectedLanguage, the culture,
' CPConfiguration, the ribbon text and the pressed menu item together.
#Const CLOSENOMESSAGE = True
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits MainFormBase
        Implements ILocalization
        Implements Orion.Applications.IApplication
        Implements Orion.Core.IParticle

#Region " Private variables "
        ' Variable for command arguments
        ''' <summary>
        ''' Path of the first file seen in the last drag-over; empty when there is none.
        ''' </summary>
        Private mvarFormatString As String
        ''' <summary>
        ''' Current UI language. Each localization handler writes it, and the SelectedLanguage
        ''' setter compares against it, so the setter does nothing when asked for the language
        ''' already stored here.
        ''' </summary>
        Private mvarSelectedLanguage As Connectors.MSOlap80.Constants.LanguageEnum
#End Region

#Region " Controls "
#End Region

#Region " Document handling "

        '******************************************************************************
        '  Function: DeleteItem     
        '  Description: Remove the dashboard panel from the dashboard document it belongs to
        '  Parameters: MyItem - dashboard panel
        '  Returns: void -
        '******************************************************************************
        Friend Sub DeleteItem(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel)
            ' A document matches when its Tag is a QueryDashBoard whose ObjectID equals that of
            ' the panel's own dashboard.
            Dim ArrayDoc As ArrayList = New ArrayList()
            Dim CpDocument As DockingManager.DockContent
            Dim TagString As String = ""

            If MyItem Is Nothing Then Exit Sub
            ' Nothing is removed unless there is an active document, even if other documents are
            ' open.
            If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If Me.DockingManager.DocumentsCount <= 0 Then Exit Sub

            For Each CpDocument In Me.DockingManager.Documents

                TagString = ""

                If Not CpDocument.Tag Is Nothing Then
                    ' GetType() Is compares exact types, so a Tag whose type derives from
                    ' QueryDashBoard is not matched here.
                    If CpDocument.Tag.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard) Then
                        TagString = DirectCast(CpDocument.Tag, Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard).ObjectID
                    End If
                End If

                ' TagString is cleared on every pass, so a document without a matching Tag cannot
                ' reuse the ObjectID found for an earlier document.
                If MyItem.QueryDashBoard.ObjectID.Equals(TagString) Then
                    If TypeOf CpDocument Is FormQueryDashboardSource Then
                        ' Only the first matching document of type FormQueryDashboardSource has
                        ' the panel removed; the loop then ends, and later matching documents are
                        ' left as they are.
                        DirectCast(CpDocument, FormQueryDashboardSource).RemoveQueryLayoutPanel(MyItem, True)
                        Exit Sub
                    End If

                End If

            Next

        End Sub

        '******************************************************************************
        '  Function: DeleteItem     
        '  Description: Close all documents that show the static report
        '  Parameters: MyItem - static report
        '  Returns: void -
        '******************************************************************************
        Friend Sub DeleteItem(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport)
            ' Every open view of the static report is closed, whether it shows one of its query
            ' static reports or a single panel of one.
            Dim ArrayDoc As ArrayList = New ArrayList()
            Dim CpDocument As DockingManager.DockContent
            Dim TagString As String = ""

            If MyItem Is Nothing Then Exit Sub
            ' An active document is required before any document is examined.
            If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If Me.DockingManager.DocumentsCount <= 0 Then Exit Sub

            For Each CpDocument In Me.DockingManager.Documents

                TagString = ""

                If Not CpDocument.Tag Is Nothing Then
                    ' For a QueryStaticReport tag, the ID compared is that of its parent
                    ' StaticReport, one level up from the tag.
                    If CpDocument.Tag.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport) Then
                        TagString = DirectCast(CpDocument.Tag, Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport).StaticReport.ObjectID
                    ElseIf CpDocument.Tag.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel) Then
                        ' For a panel tag, the ID is taken two levels up. For example, report R
                        ' with two query reports Q1 and Q2, where Q1 also has one panel open in
                        ' its own document, gives three matching documents, and all three are
                        ' closed.
                        TagString = DirectCast(CpDocument.Tag, Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel).QueryStaticReport.StaticReport.ObjectID
                    End If
                End If

                ' Matches are collected first and closed afterwards, so the Documents enumeration
                ' is finished before any DeleteDocument call runs.
                If MyItem.ObjectID.Equals(TagString) Then
                    ArrayDoc.Add(CpDocument)
                End If

            Next

            ' The docking manager is refreshed only when at least one document was closed.
            If ArrayDoc.Count > 0 Then
                For Each CpDocument In ArrayDoc
                    DeleteDocument(CpDocument)
                Next

                If ArrayDoc IsNot Nothing Then
                    If ArrayDoc.Count > 0 Then
                        ArrayDoc.Clear()
                    End If
                    ArrayDoc = Nothing
                End If

                Me.DockingManager.Refresh()
            End If

        End Sub
        '******************************************************************************
        '  Function: DeleteItem     
        '  Description: Close all documents that show the query static report
        '  Parameters: MyItem - query static report
        '  Returns: void -
        '******************************************************************************
        Friend Sub DeleteItem(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport)
            ' Same as the static report overload, except that matching stops at the query static
            ' report itself: its own document and its panel documents close, while documents of
            ' sibling query reports under the same static report stay open.
            Dim ArrayDoc As ArrayList = New ArrayList()
            Dim CpDocument As DockingManager.DockContent
            Dim TagString As String = ""

            If MyItem Is Nothing Then Exit Sub
            ' An active document is required before any document is examined.
            If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If Me.DockingManager.DocumentsCount <= 0 Then Exit Sub

            For Each CpDocument In Me.DockingManager.Documents

                TagString = ""

                If Not CpDocument.Tag Is Nothing Then
                    ' Here the tag's own ObjectID is compared, not the ID of its StaticReport.
                    If CpDocument.Tag.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport) Then
                        TagString = DirectCast(CpDocument.Tag, Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport).ObjectID
                    ElseIf CpDocument.Tag.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel) Then
                        ' A panel document matches through its parent QueryStaticReport's
                        ' ObjectID.
                        TagString = DirectCast(CpDocument.Tag, Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel).QueryStaticReport.ObjectID
                    End If
                End If

                If MyItem.ObjectID.Equals(TagString) Then
                    ArrayDoc.Add(CpDocument)
                End If

            Next

            ' Matched documents are closed only after the enumeration has finished.
            If ArrayDoc.Count > 0 Then
                For Each CpDocument In ArrayDoc
                    DeleteDocument(CpDocument)
                Next

                If ArrayDoc IsNot Nothing Then
                    If ArrayDoc.Count > 0 Then
                        ArrayDoc.Clear()
                    End If
                    ArrayDoc = Nothing
                End If

                Me.DockingManager.Refresh()
            End If

        End Sub

#End Region

#Region " Event Handlers and Properties"

        ''' <summary>
        ''' OnMeActivated 
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' 04.10.2010 - Set local settings of CubePlayer
        ''' </remarks>
        Protected Overrides Sub OnMeActivated(ByVal sender As Object, ByVal e As EventArgs)
            ' mvarFirstPass makes the whole setup run once, on the first activation only.
            If mvarFirstPass Then
                mvarFirstPass = False

                ' On the first activation the main window is brought to the foreground.
                Dim HWndPrev As New IntPtr
                If HWndPrev.Equals(Me.Handle) = False Then
                    Win32Helper.SetForegroundWindow(Me.Handle)
                End If

                If Not DCStartPage Is Nothing Then
                    If Not DCStartPage.MainPanel Is Nothing Then
                        DCStartPage.MainPanel.InitialiseControlState()
                    End If
                End If

                ' English is pressed as a default here; the language handlers below clear all five
                ' items and press the right one again.
                MenuLocalizationEnglish.Pressed = True

                Try
                    ' Only the Black and Silver styles are applied explicitly; any other stored
                    ' style leaves the current skin. Exceptions are ignored so that a bad setting
                    ' does not stop the rest of the setup.
                    Select Case Me.CPConfiguration.VisualStyle
                        Case C1.Win.C1Ribbon.VisualStyle.Office2007Black
                            OnMenuSkinsBlack(Nothing, EventArgs.Empty)
                            MenuSkinsBlack.Pressed = True
                        Case C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                            OnMenuSkinsSilver(Nothing, EventArgs.Empty)
                            MenuSkinsSilver.Pressed = True
                    End Select

                Catch ex As Exception
                End Try

                Try

                    ' Ribbon minimized state and QAT position are restored from the configuration,
                    ' with failures ignored.
                    CPRibbon.Minimized = Me.CPConfiguration.RibbonMinimized
                    CPRibbonQAT.BelowRibbon = Me.CPConfiguration.QatBelowRibbon

                Catch ex As Exception

                End Try


                ' On the first run the handler is called directly rather than through the
                ' SelectedLanguage setter, because mvarSelectedLanguage has just been set to that
                ' value and the setter would therefore skip it.
                If IsFirstTime Then

                    ' A language outside the five handled cases is stored here but applies no
                    ' culture and changes no menu item.
                    mvarSelectedLanguage = mvarCPConfiguration.SelectedLanguage

                    Select Case mvarSelectedLanguage
                        Case Connectors.MSOlap80.Constants.LanguageEnum.English
                            OnToolButtonLocalizationEnglish(Nothing, EventArgs.Empty)
                        Case Connectors.MSOlap80.Constants.LanguageEnum.Croatian
                            OnToolButtonLocalizationCroatian(Nothing, EventArgs.Empty)
                        Case Connectors.MSOlap80.Constants.LanguageEnum.French
                            OnToolButtonLocalizationFrench(Nothing, EventArgs.Empty)
                        Case Connectors.MSOlap80.Constants.LanguageEnum.German
                            OnToolButtonLocalizationGerman(Nothing, EventArgs.Empty)
                        Case Connectors.MSOlap80.Constants.LanguageEnum.Spanish
                            OnToolButtonLocalizationSpanish(Nothing, EventArgs.Empty)
                    End Select

                Else
                    ' English is not passed to the setter; either way, ResetLocalization then
                    ' reapplies the text for the current culture.
                    If Me.mvarCPConfiguration.SelectedLanguage <> Connectors.MSOlap80.Constants.LanguageEnum.English Then
                        Me.SelectedLanguage = Me.mvarCPConfiguration.SelectedLanguage
                    End If
                    ResetLocalization()
                End If

                ' Command-line files are opened last, after skin and language are applied.
                If Not mvarCmdArgs Is Nothing Then
                    If mvarCmdArgs.Length > 0 Then
                        Me.Refresh()
                        ' Refresh and DoEvents let the window finish painting before ExternalCall
                        ' opens the files.
                        Application.DoEvents()
                        ExternalCall(mvarCmdArgs)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' OnMeClosing 
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' 05.10.2010 - Created
        ''' </remarks>
        Protected Overrides Sub OnMeClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

            ' A failure to save the start page is ignored so that closing still continues.
            Try
                ' Save start page
                If SkipSavingStartPage = False Then
                    Me.DCStartPage.StartPage.SaveStartPage()
                End If
            Catch ex As Exception
            End Try

            ' Restoring a minimized window keeps the confirmation box's owner window visible.
            Try
                ' Change state from minimized
                If Me.WindowState = FormWindowState.Minimized Then
                    Me.WindowState = FormWindowState.Normal
                End If

                ' When ShutDownNOMessage is False, the user's answer decides: Yes lets the form
                ' close and No cancels it.
                If ShutDownNOMessage = False Then
                    Dim StrTest As String

                    StrTest = My.Resources.CubePlayerLocalization.MESSAGE_APPLICATION_CLOSING & "'CubePlayer' ?"

                    Select Case MessageBox.Show(Me, StrTest, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        Case DialogResult.Yes
                            e.Cancel = False
                        Case DialogResult.No
                            e.Cancel = True
                    End Select
                ElseIf Not e Is Nothing Then
                    ' With no confirmation asked, closing is forced through even if an earlier
                    ' handler had set Cancel.
                    e.Cancel = False
                End If

                ' if e cancel
                Me.Refresh()

                ' A Nothing e is treated like a confirmed close, so the saves below still run.
                If e Is Nothing OrElse e.Cancel = False Then

                    ' Set the application to closing state
                    mvarIsApplicationClosing = True
                    ' The closing flag is set before the window is minimized and before the layout
                    ' and QAT items are saved, and the saves happen only when closing is not
                    ' cancelled.
                    Me.WindowState = FormWindowState.Minimized

                    ' Save Docking Windows State on Exit
                    SaveDockingWindowsOnExit()

                    ' Save Ribbon Qat Label in ini file
                    SaveRibbonQatItems()
                End If

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' isShutDownWithNoMesage 
        ''' </summary>
        ''' <remarks>
        ''' 15.10.2010 - Created
        ''' </remarks>
        Public Property ShutDownWithNoMesage() As Boolean
            Get
                ' When True, OnMeClosing skips the confirmation box and always lets the form
                ' close.
                Return ShutDownNOMessage
            End Get
            Set(ByVal Value As Boolean)
                ShutDownNOMessage = Value
            End Set
        End Property

        Public Sub SaveDockingWindowsOnExit()

            Try
                ' Close All Windows
                OnMenuWindowsCloseAll(Nothing, EventArgs.Empty)
                ' Documents are closed and docking contents hidden before the layout is written,
                ' so the saved XML is taken after those windows are gone.
                HideAllDockingContents()

                ' If directory doesn't exist, create it
                If IO.Directory.Exists(mvarDockPanelPath) = False Then
                    ' The folder is created first so that SaveAsXml has a place to write to.
                    IO.Directory.CreateDirectory(mvarDockPanelPath)
                End If

                ' The layout file is replaced only when Save-on-exit is pressed; otherwise the
                ' previous file stays as it was.
                If MenuWindowsSaveOnExit.Pressed = True Then
                    ' The old file is deleted before writing the new one, and any exception ends
                    ' the method silently.
                    If IO.File.Exists(mvarDockPanelFile) Then IO.File.Delete(mvarDockPanelFile)
                    DockingManager.SaveAsXml(mvarDockPanelFile, Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                End If

            Catch ex As Exception
            End Try

        End Sub

        Private Sub SaveDockingWindows()

            ' Unlike SaveDockingWindowsOnExit, this leaves all windows open and always overwrites
            ' the layout file, whatever the Save-on-exit setting.
            Try

                ' If directory doesn't exist, create it
                If IO.Directory.Exists(mvarDockPanelPath) = False Then
                    IO.Directory.CreateDirectory(mvarDockPanelPath)
                End If

                If IO.File.Exists(mvarDockPanelFile) Then IO.File.Delete(mvarDockPanelFile)
                DockingManager.SaveAsXml(mvarDockPanelFile, Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' OnDragDrop
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' Copy FilePath from Outlook Files 
        ''' 12.12.2010 - Created
        ''' </remarks> 
        Private Sub FormMain_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

            ' A one-element array, so that a single path can be passed to ExternalCall.
            Dim MyOutlookFiles As String() = New String(0) {}
            Dim FieldName As String = "FileNameW"
            Dim MyCtrl As Control

            ' The path used comes from mvarFormatString, set by FormMain_DragOver, not from the
            ' drop data itself.
            If e.Data.GetDataPresent(FieldName) = True Then

                If mvarFormatString <> "" Then

                    ' MDX 
                    MyOutlookFiles(0) = mvarFormatString
                    ' GetChildAtPoint returns only a direct child of the form, so the test below
                    ' holds when the drop lands on DockingPanel itself.
                    MyCtrl = Me.GetChildAtPoint(Me.PointToClient(New Point(e.X, e.Y)))

                    ' Check active window name is MDXQueryEditor 
                    If MyCtrl Is DockingPanel Then

                        ' Dropped on DockingPanel, the file goes into the active MDX query editor;
                        ' if the active document is of another type, the drop does nothing.
                        If TypeOf DockingPanel.ActiveDocument Is FormMDXQuerySource Then
                            DirectCast(DockingPanel.ActiveDocument, FormMDXQuerySource).PasteExternalFile(New LocalRepositoryFile(MyOutlookFiles(0)))
                        End If

                    Else
                        ' Dropped anywhere else, the path is handed to ExternalCall, the same
                        ' route used for command-line files.
                        ExternalCall(MyOutlookFiles)
                    End If
                End If

            ElseIf e.Data.GetDataPresent("FileGroupDescriptor") = True Then

                ' mail
                Try
                    ' Outlook attachments carry no file path, so the attachment is first extracted
                    ' from the drag data and the resulting path is opened.
                    MyOutlookFiles(0) = Utility.Mail.ExtractOutlookAttachement(e)
                    Me.ExternalCall(MyOutlookFiles)
                Catch ex As Exception
                    ' Extraction or open errors are shown to the user instead of being ignored,
                    ' unlike most handlers in this file.
                    MessageBox.Show(String.Format("Error while extracting attachement:{0}{1}", vbCrLf, ex.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try

            End If

            ' The cursor is reset on every path, including drops in neither format.
            MainForm.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' OnDragOver
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' 12.12.2010 - Created
        ''' </remarks>
        Private Sub FormMain_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
            ' Runs on every drag-over, clearing and then refilling mvarFormatString for the drop
            ' handler.
            Dim Formats As String() = e.Data.GetFormats()
            Dim MyFormat As DragDropEffects = DragDropEffects.None
            Dim FieldName As String = ""
            Dim Files As Object

            ' Assign values to globals
            mvarFormatString = ""

            If e.Data.GetDataPresent("FileNameW") = True Then

                Files = e.Data.GetData("FileNameW")
                ' Only the first path is kept; dragging three files keeps the first one, and the
                ' other two are ignored.
                mvarFormatString = CType(Files, String())(0)

                If mvarFormatString <> "" Then
                    MyFormat = DragDropEffects.Copy
                End If

            ElseIf e.Data.GetDataPresent("FileGroupDescriptor") = True Then
                ' Attachments get Copy without their content being checked; extraction happens
                ' only on drop.
                MyFormat = DragDropEffects.Copy
            End If

            ' Any other format gets None, so the form refuses the drop.
            e.Effect = MyFormat

        End Sub

        Private Sub SaveRibbonQatItems()

            ' Errors while building the QAT string are ignored so that closing is not interrupted.
            Try
                Me.CPConfiguration.BuildQatMenusString()
            Catch ex As Exception
            End Try

        End Sub

#End Region

#Region " Language handling "

        ''' <summary>
        ''' Gets the current language selected in the localization menu
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SelectedLanguage() As Connectors.MSOlap80.Constants.LanguageEnum Implements ILocalization.SelectedLanguage
            Get
                ' Returns the stored field, which the localization handlers keep up to date.
                Return Me.mvarSelectedLanguage
            End Get
            Set(ByVal Value As Connectors.MSOlap80.Constants.LanguageEnum)
                ' Set the language
                If Me.mvarSelectedLanguage <> Value Then
                    ' The field is set here and then set again by the chosen handler.
                    Me.mvarSelectedLanguage = Value

                    ' Dispatching to the menu handler makes a programmatic change update the
                    ' culture, configuration, ribbon text and menu state just as a click does.
                    Select Case Me.mvarSelectedLanguage
                        Case Connectors.MSOlap80.Constants.LanguageEnum.English
                            Me.OnToolButtonLocalizationEnglish(Nothing, EventArgs.Empty)
                        Case Connectors.MSOlap80.Constants.LanguageEnum.Croatian
                            Me.OnToolButtonLocalizationCroatian(Nothing, EventArgs.Empty)
                        Case Connectors.MSOlap80.Constants.LanguageEnum.French
                            Me.OnToolButtonLocalizationFrench(Nothing, EventArgs.Empty)
                        Case Connectors.MSOlap80.Constants.LanguageEnum.German
                            Me.OnToolButtonLocalizationGerman(Nothing, EventArgs.Empty)
                        Case Connectors.MSOlap80.Constants.LanguageEnum.Spanish
                            Me.OnToolButtonLocalizationSpanish(Nothing, EventArgs.Empty)
                    End Select
                End If
            End Set
        End Property

        ''' <summary>
        ''' Change language to English
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' Initial Development: 19.10.2006
        ''' </remarks>
        Private Sub OnToolButtonLocalizationEnglish(ByVal sender As Object, ByVal e As EventArgs) Handles MenuLocalizationEnglish.Click

            ' All five items are cleared first, and only the chosen one is pressed again after
            ' ResetLocalization, so exactly one ends up pressed.
            MenuLocalizationEnglish.Pressed = False
            MenuLocalizationCroatian.Pressed = False
            MenuLocalizationFrench.Pressed = False
            MenuLocalizationGerman.Pressed = False
            MenuLocalizationSpanish.Pressed = False

            ' Field, culture and configuration are updated before ResetLocalization reapplies the
            ' text.
            mvarSelectedLanguage = Connectors.MSOlap80.Constants.LanguageEnum.English
            If Me.mvarCulture Is Nothing Then Me.mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")

            ' Storing the choice in CPConfiguration lets it be restored on a later first
            ' activation.
            Me.CPConfiguration.SelectedLanguage = Me.mvarSelectedLanguage
            ResetLocalization()
            ' The English item is pressed only after the text has been reset.
            MenuLocalizationEnglish.Pressed = True

            MainForm.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' Change language to Croatian
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' Initial Development: 19.10.2006
        ''' </remarks>
        Private Sub OnToolButtonLocalizationCroatian(ByVal sender As Object, ByVal e As EventArgs) Handles MenuLocalizationCroatian.Click

            ' Same sequence as the English handler, with the Croatian value.
            MenuLocalizationEnglish.Pressed = False
            MenuLocalizationCroatian.Pressed = False
            MenuLocalizationFrench.Pressed = False
            MenuLocalizationGerman.Pressed = False
            MenuLocalizationSpanish.Pressed = False

            mvarSelectedLanguage = Connectors.MSOlap80.Constants.LanguageEnum.Croatian
            If Me.mvarCulture Is Nothing Then Me.mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            ' hr-HR is the Croatian (Croatia) culture that ResetLocalization reads from
            ' mvarCulture.
            Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")

            Me.CPConfiguration.SelectedLanguage = Me.mvarSelectedLanguage
            ResetLocalization()
            MenuLocalizationCroatian.Pressed = True

            MainForm.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' Change language to French
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' Initial Development: 19.10.2006
        ''' </remarks>
        Private Sub OnToolButtonLocalizationFrench(ByVal sender As Object, ByVal e As EventArgs) Handles MenuLocalizationFrench.Click

            MenuLocalizationEnglish.Pressed = False
            MenuLocalizationCroatian.Pressed = False
            MenuLocalizationFrench.Pressed = False
            MenuLocalizationGerman.Pressed = False
            MenuLocalizationSpanish.Pressed = False

            mvarSelectedLanguage = Connectors.MSOlap80.Constants.LanguageEnum.French
            If Me.mvarCulture Is Nothing Then Me.mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            ' fr-FR is the French (France) culture.
            Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")

            Me.CPConfiguration.SelectedLanguage = Me.mvarSelectedLanguage
            ResetLocalization()
            MenuLocalizationFrench.Pressed = True

            MainForm.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' Change language to German
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' Initial Development: 19.10.2006
        ''' </remarks>
        Private Sub OnToolButtonLocalizationGerman(ByVal sender As Object, ByVal e As EventArgs) Handles MenuLocalizationGerman.Click

            MenuLocalizationEnglish.Pressed = False
            MenuLocalizationCroatian.Pressed = False
            MenuLocalizationFrench.Pressed = False
            MenuLocalizationGerman.Pressed = False
            MenuLocalizationSpanish.Pressed = False

            mvarSelectedLanguage = Connectors.MSOlap80.Constants.LanguageEnum.German
            If Me.mvarCulture Is Nothing Then Me.mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            ' de-DE is the German (Germany) culture.
            Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")

            Me.CPConfiguration.SelectedLanguage = Me.mvarSelectedLanguage
            ResetLocalization()
            MenuLocalizationGerman.Pressed = True

            MainForm.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' Change language to Spanish
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' Initial Development: 19.10.2006
        ''' </remarks>
        Private Sub OnToolButtonLocalizationSpanish(ByVal sender As Object, ByVal e As EventArgs) Handles MenuLocalizationSpanish.Click

            ' Same sequence as the English handler, ending with only the Spanish item pressed.
            MenuLocalizationEnglish.Pressed = False
            MenuLocalizationCroatian.Pressed = False
            MenuLocalizationFrench.Pressed = False
            MenuLocalizationGerman.Pressed = False
            MenuLocalizationSpanish.Pressed = False

            mvarSelectedLanguage = Connectors.MSOlap80.Constants.LanguageEnum.Spanish
            If Me.mvarCulture Is Nothing Then Me.mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            ' es-ES is the Spanish (Spain) culture.
            Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")

            Me.CPConfiguration.SelectedLanguage = Me.mvarSelectedLanguage
            ResetLocalization()
            MenuLocalizationSpanish.Pressed = True

            MainForm.Cursor = Cursors.Default

        End Sub

#Region " Check CP version "

        Private Sub CheckVersion()

            ' The RTMeasures item is hidden only when ProductVer is exactly the string "2.0"; for
            ' any other value its visibility is left unchanged.
            If ProductVer = "2.0" Then
                If RTMeasures.Visible Then RTMeasures.Visible = False
            End If

        End Sub

#End Region

#End Region

    End Class

End Namespace
