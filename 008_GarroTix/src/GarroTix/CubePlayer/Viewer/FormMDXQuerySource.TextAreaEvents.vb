' Handles mouse, keyboard and drag-and-drop events from the MDX query editor's secondary and
' active text areas. Mouse-up rebuilds the popup menu's enabled items from the selection, the undo
' stack and the clipboard, and keeps any clipboard file path in mvarClipBoardFile. Key handlers
' show or hide the IntelliSense form, route find shortcuts, and map function keys to menu
' handlers. Drag-over decides whether a drag is accepted and records the recognised format in
' mvarFormatString, which drag-drop then reads, so drag-over must run first for the same drag.
' Most handlers end by calling SetMainFormMenus so the main form's menus follow the editor state.
#Region "IMPORTS"
Imports GarroTix.CubePlayer.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.CubePlayer.Constants
Imports System.IO
Imports GarroTix.CubePlayer.Dialogs
Imports System.DirectoryServices
Imports GarroTix.CubePlayer.Viewer.QueryEditor
Imports GarroTix.Reporting
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Utility
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.CubePlayer.Engine
Imports GarroTix.CubePlayer.Viewer.Common
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Dialogs
Imports ICSharpCode.TextEditor
Imports ICSharpCode.TextEditor.Actions
Imports ICSharpCode.TextEditor.Document
Imports ICSharpCode.TextEditor.Util
Imports System.Runtime.InteropServices
Imports GarroTix.ServerSide
Imports GarroTix.CubePlayer.Constants.SplitContainerSettings
Imports System.ServiceProcess
#End Region
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMDXQuerySource
    Inherits GarroTix.DockingManager.DockContent


#Region "Secondary TextArea Stuff"

    ''' <summary>
    ''' Recomputes the popup menu's enabled items on a left or right button release, and shows the
    ''' menu only for the right button.
    ''' </summary>
    Private Sub OnSecondaryTextAreaMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Cleared first so a path from an earlier click never survives; it is set again only when
        ' the clipboard currently holds a file name list.
        mvarClipBoardFile = ""

        ' Without a popup menu, or with an empty one, neither the menu states nor SetMainFormMenus
        ' are updated.
        If MdxQueryEditor.PopupMenu Is Nothing Then Exit Sub
        If MdxQueryEditor.PopupMenu.Items.Count <= 0 Then Exit Sub

        If e.Button = Windows.Forms.MouseButtons.Left OrElse e.Button = Windows.Forms.MouseButtons.Right Then
            ' Selection-dependent items start disabled and are re-enabled below only when some
            ' text is selected.
            MenuCut.Enabled = False
            MenuCopy.Enabled = False
            MenuPaste.Enabled = False
            MenuCreate.Enabled = False
            MenuInsertMdxFunction.Enabled = False

            MenuUndo.Enabled = MdxQueryEditor.Document.UndoStack.CanUndo
            MenuRedo.Enabled = MdxQueryEditor.Document.UndoStack.CanRedo

            MenuFind.Enabled = MdxQueryEditor.Text.Length > 0
            ' Only this handler updates MenuFolding; the active text area's mouse-up leaves it
            ' unchanged.
            MenuFolding.Enabled = MdxQueryEditor.EnableFolding

            If MdxQueryEditor.SelectedText.Length > 0 Then
                MenuCut.Enabled = True
                MenuCopy.Enabled = True
                MenuCreate.Enabled = True
                MenuInsertMdxFunction.Enabled = True
            End If

            Try

                ' Any clipboard failure lands in the Catch, which clears the file path; MenuPaste
                ' keeps whatever value it had reached before the failure.
                Dim data As IDataObject = Clipboard.GetDataObject

                'Provjeri da li je na clipboardu FileDrop ili ordinarni text
                If data.GetDataPresent(DataFormats.Text) Then
                    ' Plain text enables Paste on its own, and then the format scan for a file is
                    ' skipped, so mvarClipBoardFile stays empty.
                    MenuPaste.Enabled = True
                Else
                    'Provjeri da li je na clipboardu file
                    Dim FormatList As String() = data.GetFormats()
                    ' Only reached for clipboards without text, such as a file copied in the
                    ' shell.
                    If Not FormatList Is Nothing AndAlso FormatList.Length > 0 Then

                        For Each Format As String In FormatList
                            Select Case Format

                                Case "Shell IDList Array"
                                Case "DataObjectAttributes"

                                ' VB Case blocks do not fall through, so the empty FileDrop and
                                ' other branches do nothing and only FileNameW is read.
                                Case "FileDrop"
                                Case "FileNameW"
                                    Dim obj As Object = data.GetData(Format)
                                    ' Takes the first entry of the returned string array as the
                                    ' clipboard file path.
                                    mvarClipBoardFile = CType(obj, String())(0)

                                    ' Paste is enabled only when that path is non-empty.
                                    MenuPaste.Enabled = mvarClipBoardFile <> ""

                                Case "FileName"
                                Case "Shell Object Offsets"

                                Case "Preferred DropEffect"

                            End Select
                        Next

                    End If
                End If

            Catch ex As System.Exception

                mvarClipBoardFile = ""

            End Try

            SetMainFormMenus()

        End If


        ' The mouse position is relative to the text area, so it is converted to screen
        ' coordinates before the popup is placed.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim Pt As New Point(e.X, e.Y)
            MdxQueryEditor.PopupMenu.Show(MdxQueryEditor.SecondaryActiveTextAreaControl.TextArea.PointToScreen(Pt))
        End If

    End Sub

    Private Sub OnSecondaryActiveTextAreaClick(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub OnSecondaryTextAreaKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

    End Sub

    ''' <summary>
    ''' Refreshes the main form's menus after every key release in the secondary area, since edits
    ''' can change undo, selection and text state.
    ''' </summary>
    Private Sub OnSecondaryTextAreaKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        SetMainFormMenus()
    End Sub

    ''' <summary>
    ''' Reacts to keys before they are typed into the secondary area; the whole body sits in a Try
    ''' whose Catch ignores every error.
    ''' </summary>
    Private Sub OnSecondaryTextAreaKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Try

            ' PrevChar is the character just before the selection start, or "" at offset 0; for
            ' text "a.b" with the caret at 2 it is ".".
            Dim cp As Int32 = MdxQueryEditor.SelectionStart
            Dim PrevChar As String = ""

            If cp > 0 Then
                PrevChar = MdxQueryEditor.Text.Substring(cp - 1, 1)
            End If

            Select Case e.KeyCode
                Case Windows.Forms.Keys.OemPeriod
                    ' A period shows IntelliSense in function mode only when the form is hidden
                    ' and the previous character is not already a period; otherwise the period
                    ' hides the form, so typing ".." closes it.
                    If Not (IntelliSenseForm.Visible OrElse PrevChar = ".") Then
                        Dim p As Point = MdxQueryEditor.SecondaryActiveTextAreaControl.Caret.ScreenPosition
                        ' Places the form 5 pixels to the right of the caret's screen position.
                        p.X += 5
                        ShowIntelliSense(IntelliSenseForm.FunctionMode, p)
                    Else
                        IntelliSenseForm.Hide()
                    End If

                Case Windows.Forms.Keys.Back
                    ' Holds the text of the whole line that contains the caret, not a single
                    ' character.
                    Dim CurrentCharWasDeleted As String = MdxQueryEditor.SecondaryActiveTextAreaControl.Document.GetText(MdxQueryEditor.SecondaryActiveTextAreaControl.Document.GetLineSegmentForOffset(MdxQueryEditor.SecondaryActiveTextAreaControl.Caret.Offset))

                    ' On an empty line Backspace always hides the form; on a non-empty line the
                    ' form stays open only when the character before the caret is a period.
                    If CurrentCharWasDeleted <> "" Then
                        If Not PrevChar = "." Then
                            IntelliSenseForm.Hide()
                        End If
                    Else
                        IntelliSenseForm.Hide()
                    End If

                ' Escape only hides IntelliSense; it is not otherwise consumed here.
                Case Windows.Forms.Keys.Escape
                    If IntelliSenseForm.Visible Then
                        IntelliSenseForm.Hide()
                    End If

                Case Else
                    ' Other keys matter only with Control held: Ctrl+Space opens IntelliSense if
                    ' hidden, and both Ctrl+F and Ctrl+H open the same find dialog.
                    If e.Control Then
                        Select Case e.KeyCode
                            Case Windows.Forms.Keys.Space
                                If Not IntelliSenseForm.Visible Then
                                    Dim p As Point = MdxQueryEditor.SecondaryActiveTextAreaControl.Caret.ScreenPosition
                                    p.X += 5
                                    ShowIntelliSense(IntelliSenseForm.FunctionMode, p)
                                End If
                                Exit Sub

                            Case Windows.Forms.Keys.F
                                OnMenuFind(Nothing, EventArgs.Empty)
                                Exit Sub

                            Case Windows.Forms.Keys.H
                                OnMenuFind(Nothing, EventArgs.Empty)
                                Exit Sub

                        End Select
                    End If

            End Select

        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Completes a drop using mvarFormatString as set by the preceding drag-over.
    ''' </summary>
    Private Sub OnSecondaryTextAreaDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

        ' A LocalRepositoryFile marker can come from either drag-over branch: a shell file drag
        ' with several formats, or a single in-process item whose format is that type's name.
        If mvarFormatString.Equals(GetType(LocalRepositoryFile).FullName) Then
            'Provjeri da li se radi o file Drop-u
            Dim fs As String() = e.Data.GetFormats()

            ' For a shell file drag, each FileNameW entry is turned into a LocalRepositoryFile and
            ' pasted only if it reports itself valid; errors during the scan are ignored.
            If Not fs Is Nothing AndAlso fs.Length > 1 Then
                ' ako je file drop
                Try
                    For Each sf As String In fs
                        Select Case sf

                            Case "Shell IDList Array"
                            Case "DataObjectAttributes"

                            Case "FileDrop"
                            Case "FileNameW"
                                Dim obj As Object = e.Data.GetData(sf)
                                Dim fName As String = ""
                                fName = CType(obj, String())(0)

                                If fName <> "" Then
                                    Dim LocRepF As New LocalRepositoryFile(fName)
                                    If LocRepF.IsValid = True Then
                                        PasteExternalFile(LocRepF)
                                    End If
                                End If
                            Case "FileName"
                            Case "Shell Object Offsets"

                            Case "Preferred DropEffect"

                        End Select
                    Next
                Catch ex As System.Exception

                End Try
            Else
                ' A single-format drag under the same marker is an in-process repository file
                ' object, handed to DropItemOnEditor like other items.
                If Not fs Is Nothing AndAlso fs.Length = 1 Then
                    DropItemOnEditor(e.Data.GetData(mvarFormatString))
                End If
            End If

        Else
            ' Every other recognised format passes the object stored under that exact format name
            ' to DropItemOnEditor.
            DropItemOnEditor(e.Data.GetData(mvarFormatString))
        End If

        SetMainFormMenus()

    End Sub


    ''' <summary>
    ''' Decides the drop effect on each drag-over event and stores the accepted format for
    ''' OnSecondaryTextAreaDragDrop.
    ''' </summary>
    Private Sub OnSecondaryTextAreaDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        'Ovo je potrebno staviti da se desava u DragOver

        Dim fh As String() = e.Data.GetFormats
        Dim sFormatString As String = "" 'Gledaj odmah dole y formatStringu
        ' Reset on every event so a format from an earlier drag never carries over.
        mvarFormatString = ""

        If Not (fh Is Nothing) Then

            ' Data with several formats is treated as a shell file drag; it is accepted with Copy
            ' only when the first FileNameW path makes a valid LocalRepositoryFile, and otherwise
            ' e.Effect is left as it was.
            If fh.Length > 1 Then
                Try
                    Dim sf As String

                    For Each sf In fh
                        Select Case sf

                            Case "Shell IDList Array"
                            Case "DataObjectAttributes"

                            Case "FileDrop"
                            Case "FileNameW"
                                Dim obj As Object = e.Data.GetData(sf)
                                Dim fName As String = ""
                                fName = CType(obj, String())(0)

                                If fName <> "" Then
                                    Dim LocRepF As New LocalRepositoryFile(fName)
                                    If LocRepF.IsValid = True Then

                                        e.Effect = DragDropEffects.Copy
                                        mvarFormatString = GetType(LocalRepositoryFile).FullName

                                    End If
                                End If
                            Case "FileName"
                            Case "Shell Object Offsets"

                            Case "Preferred DropEffect"

                        End Select
                    Next
                Catch ex As System.Exception

                End Try

            Else
                Dim i As Integer

                ' This branch runs only when there is at most one format, so the loop yields that
                ' single format name, or "" for an empty array. For example, a lone format
                ' "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension" is kept unchanged.
                For i = fh.GetLowerBound(0) To fh.GetUpperBound(0)
                    sFormatString = sFormatString & fh(i)

                Next

                ' Stored even when no case below matches; the None effect then keeps the drop from
                ' being accepted.
                mvarFormatString = sFormatString

                ' A single format must equal the full type name of one of the listed cube, query
                ' function, solution, repository, catalog or report types to be accepted as Copy.
                Select Case sFormatString
                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunction).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(LocalRepositoryFile).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(CPCatalogFile).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport).FullName
                        e.Effect = DragDropEffects.Copy

                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport).FullName
                        e.Effect = DragDropEffects.Copy

                    Case Else
                        e.Effect = DragDropEffects.None

                End Select

            End If

        End If

    End Sub

#End Region

#Region "Active TextArea Stuff"

#Region "Editor Intelisense"

    ''' <summary>
    ''' Returns the backing field, which may be Nothing; the handlers in this file use it without a
    ''' Nothing check, so it must be assigned before editor events arrive.
    ''' </summary>
    Public ReadOnly Property IntelliSenseForm() As FormMdxIntelliSense
        Get
            If mvarIntelliSenseForm Is Nothing Then
                Return Nothing
            End If
            Return mvarIntelliSenseForm
        End Get
    End Property

    ''' <summary>
    ''' Shows the IntelliSense form, owned by this form, only while IsProcessing is set, then
    ''' returns focus to the active text area so typing continues in the editor.
    ''' </summary>
    Private Sub OnIntellisenseStart()

        If IntelliSenseForm.IsProcessing Then
            IntelliSenseForm.Show(Me)
        End If

        MdxQueryEditor.ActiveTextAreaControl.TextArea.Focus()

    End Sub
#End Region

    Private Sub OnActiveTextAreaMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A mouse press cancels pending IntelliSense, so a later OnIntellisenseStart does not show
        ' the form.
        IntelliSenseForm.IsProcessing = False
    End Sub

    ''' <summary>
    ''' Same menu refresh as the secondary area's mouse-up, without the folding item, and with the
    ''' popup placed relative to the active text area.
    ''' </summary>
    Private Sub OnActiveTextAreaMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Cleared so only the current clipboard contents can set a file path.
        mvarClipBoardFile = ""

        ' Nothing is updated when the popup menu is missing or empty.
        If MdxQueryEditor.PopupMenu Is Nothing Then Exit Sub
        If MdxQueryEditor.PopupMenu.Items.Count <= 0 Then Exit Sub

        If e.Button = Windows.Forms.MouseButtons.Left OrElse e.Button = Windows.Forms.MouseButtons.Right Then
            MenuCut.Enabled = False
            MenuCopy.Enabled = False
            MenuPaste.Enabled = False
            MenuCreate.Enabled = False
            MenuInsertMdxFunction.Enabled = False

            MenuUndo.Enabled = MdxQueryEditor.Document.UndoStack.CanUndo
            MenuRedo.Enabled = MdxQueryEditor.Document.UndoStack.CanRedo

            MenuFind.Enabled = MdxQueryEditor.Text.Length > 0

            If MdxQueryEditor.SelectedText.Length > 0 Then
                MenuCut.Enabled = True
                MenuCopy.Enabled = True
                MenuCreate.Enabled = True
                MenuInsertMdxFunction.Enabled = True
            End If

            Try

                ' A failure here is caught below, which clears the path and skips the call to
                ' SetMainFormMenus.
                Dim data As IDataObject = Clipboard.GetDataObject

                'Provjeri da li je na clipboardu FileDrop ili ordinarni text
                If data.GetDataPresent(DataFormats.Text) Then
                    MenuPaste.Enabled = True
                Else
                    'Provjeri da li je na clipboardu file
                    Dim FormatList As String() = data.GetFormats()
                    If Not FormatList Is Nothing AndAlso FormatList.Length > 0 Then

                        For Each Format As String In FormatList
                            Select Case Format

                                Case "Shell IDList Array"
                                Case "DataObjectAttributes"

                                Case "FileDrop"
                                ' Only FileNameW is read; its first array entry becomes the
                                ' clipboard file and enables Paste when non-empty.
                                Case "FileNameW"
                                    Dim obj As Object = data.GetData(Format)
                                    mvarClipBoardFile = CType(obj, String())(0)

                                    MenuPaste.Enabled = mvarClipBoardFile <> ""

                                Case "FileName"
                                Case "Shell Object Offsets"

                                Case "Preferred DropEffect"

                            End Select
                        Next

                    End If
                End If

            Catch ex As System.Exception

                mvarClipBoardFile = ""

            End Try

            SetMainFormMenus()

        End If

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim Pt As New Point(e.X, e.Y)
            ' Converts the click point from text-area coordinates to screen coordinates for the
            ' popup.
            MdxQueryEditor.PopupMenu.Show(MdxQueryEditor.ActiveTextAreaControl.TextArea.PointToScreen(Pt))

        End If

    End Sub

    Private Sub OnActiveTextAreaClick(ByVal sender As Object, ByVal e As EventArgs)
        NemojProvjeravati = False

    End Sub

    ''' <summary>
    ''' Refreshes the menus after each key release, then maps F2 and F9 to F12 to the insert-format,
    ''' split, folding, comment and optimize handlers.
    ''' </summary>
    Private Sub OnActiveTextAreaKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        SetMainFormMenus()

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F2
                MenuInsertFormat_Click(Me, EventArgs.Empty)
            Case System.Windows.Forms.Keys.F9
                MenuSplit_Click(Me, EventArgs.Empty)
            Case System.Windows.Forms.Keys.F10
                MenuFolding_Click(Me, EventArgs.Empty)
            Case System.Windows.Forms.Keys.F11
                MenuComment_Click(Me, EventArgs.Empty)
            Case System.Windows.Forms.Keys.F12
                MenuOptimize_Click(Me, EventArgs.Empty)
            Case System.Windows.Forms.Keys.F1
                ' F1 leaves early, skipping the Ctrl+F check below.
                Exit Sub
            Case e.KeyCode = System.Windows.Forms.Keys.F And e.KeyCode = System.Windows.Forms.Keys.Control
                OnMenuFind(Me, Nothing)
        End Select

        ' KeyData carries the key plus all modifiers, so this matches Ctrl+F exactly;
        ' Ctrl+Shift+F, for example, does not open find here.
        If e.KeyData = (Keys.F Or Keys.Control) Then
            OnMenuFind(Me, Nothing)
        End If

        If e.KeyData = (Keys.M Or Keys.Control Or Keys.Alt) Then
        End If

    End Sub

#End Region

End Class
End Namespace
