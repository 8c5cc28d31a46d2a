' Handles context-menu actions on the cube table grid and calls from a table designer, keeping the
' style store IQueryTableStyle in step with in-memory state. Each menu handler opens a modal
' dialog and reads the result only when the dialog closes with OK. It then writes a value and a
' string flag such as "YES"/"NO" or "TRUE"/"FALSE" into IQueryTableStyle. Where the grid layout
' changes, it redisplays the grid through QueryTableResult and calls IfMiniActive. Measure formats
' are stored per measure under keys built from the measure name, while notes and row merging use
' single table-wide keys. The designer setters copy operation lists and pivot dictionaries onto
' the instance and set the pivot and mixed flags.
Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports System.ComponentModel

Imports GarroTix.WinForms
Imports GarroTix.WinForms.Functions
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Controls.ControlBase


Imports Microsoft.VisualBasic.VBMath
Imports Microsoft.VisualBasic

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Command
Imports C1.C1Preview
Imports C1.Win.C1Input

Imports GarroTix.Controls.MSOlap80.MiniGraph


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Table Designer"
#End Region

#Region "Changes for GarroTix Localization"
#End Region ' Changes for GarroTix Localization


#Region "Changes for Table Factory 2"
#End Region 'Changes for Table Factory 2

#Region "Changes for Table Factory 2 formatting"
#End Region ' Changes for Table Factory 2 formatting

#Region "Notes with Unmerge Added Interface"
#End Region 'Notes with Unmerge Added Interface

#Region "PR #348 Ability to change measure format in table"
    ''' <summary>
    ''' Lets the user pick a display format for the measure behind the clicked menu item. The item's
    ''' Tag is either a QueryTableParserMember or an ADOMD Member. Its UniqueName is compared with
    ''' each QueryMeasure.MeasureName, and the first equal one is edited. Choosing the original
    ''' format again counts as a reset rather than a user override.
    ''' </summary>
    Private Sub OnFormat(ByVal sender As Object, ByVal e As EventArgs)
        Dim newMeasureFormat As String = ""

        Dim CurrentMeasure As QueryMeasure = Nothing
        If sender Is Nothing Then Return
        ' The comparison is on the exact runtime type, so only a ToolStripMenuItem itself gets
        ' past this check, not a subclass.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Return
        Dim currentItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If currentItem Is Nothing Then Return
        If currentItem.Tag Is Nothing Then Return
        ' Select Case True runs the first case whose condition is True; a Tag of any other type
        ' falls through with CurrentMeasure still Nothing.
        Select Case True
            Case currentItem.Tag.GetType Is GetType(QueryTableParserMember)
                Dim MeasureTmp As QueryTableParserMember = CType(currentItem.Tag, QueryTableParserMember)
                If MeasureTmp Is Nothing Then Return
                ' CurrentMeasure is set only when a measure name matches.
                For Each measureItem As QueryMeasure In QueryTableResult.QueryMeasures
                    If MeasureTmp.UniqueName = measureItem.MeasureName Then
                        CurrentMeasure = measureItem
                        Exit For
                    End If
                Next
            Case currentItem.Tag.GetType Is GetType(Member)
                Dim MeasureTmp As Member = CType(currentItem.Tag, Member)
                If MeasureTmp Is Nothing Then Return
                For Each measureItem As QueryMeasure In QueryTableResult.QueryMeasures
                    If MeasureTmp.UniqueName = measureItem.MeasureName Then
                        CurrentMeasure = measureItem
                        Exit For
                    End If
                Next
        End Select
        ' CurrentMeasure stays Nothing when the tag is neither type or no measure name
        ' matches.
        If CurrentMeasure Is Nothing Then Return

        Dim errorBoxString As String = ""

        ' ShowDialog blocks until the dialog closes, so MeasureFormat is read only after the user
        ' has finished with it.
        Dim frmSelectFormattmp As New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmSelectFormat("A", "A", CurrentMeasure)
        frmSelectFormattmp.ImageList16 = ImageList16
        frmSelectFormattmp.SetButtonIcons()
        frmSelectFormattmp.ShowDialog(Me)

        Dim cancelCalled As Boolean = False
        Select Case True
            ' Only OK counts as acceptance; closing the dialog any other way leaves the stored
            ' format and the measure untouched.
            Case frmSelectFormattmp.DialogResult = Windows.Forms.DialogResult.OK
                newMeasureFormat = frmSelectFormattmp.MeasureFormat
            Case Else
                cancelCalled = True
        End Select

        frmSelectFormattmp.Close()
        frmSelectFormattmp.Dispose()
        frmSelectFormattmp = Nothing
        If cancelCalled Then Return

        Select Case True
            ' Example: if FormatStringOriginal is "#,##0" and the chosen format is also "#,##0",
            ' this branch stores the fixed marker string and sets the flag to "NO". Choosing
            ' "0.00" instead takes the Else branch, which stores "0.00" with "YES".
            Case newMeasureFormat = CurrentMeasure.FormatStringOriginal
                ' json: MeasureFormat_ItemUniqueName = "€|€|€"
                ' json: DoWeHaveMeasureFormat = "YES"|"NO"

                IQueryTableStyle.SetValue("MeasureFormat_" + CurrentMeasure.MeasureName, "€|€|€")
                IQueryTableStyle.SetValue("DoWeHaveMeasureFormat_" + CurrentMeasure.MeasureName, "NO")

                ' Clearing FormatStringUser and its switch together keeps the measure object
                ' consistent with the "NO" just written to the style store.
                CurrentMeasure.FormatStringUser = ""
                CurrentMeasure.UseFormatStringUser = False

            Case Else
                ' json: MeasureFormat_ItemUniqueName = "€|€|€"
                ' json: DoWeHaveMeasureFormat = "YES"|"NO"

                IQueryTableStyle.SetValue("MeasureFormat_" + CurrentMeasure.MeasureName, newMeasureFormat)
                IQueryTableStyle.SetValue("DoWeHaveMeasureFormat_" + CurrentMeasure.MeasureName, "YES")

                CurrentMeasure.FormatStringUser = newMeasureFormat
                CurrentMeasure.UseFormatStringUser = True
        End Select

        ' The grid is redisplayed only after both the style store and the measure object hold the
        ' new format.
        QueryTableResult.DisplayNewMeasureFormat(GridQueryControl, False)
        GridQueryControl.Update()

        IfMiniActive()

        ' Moves the grid's current column back to mvarMouseCol after the redisplay.
        GridQueryResults.Col = mvarMouseCol
    End Sub
#End Region


    ''' <summary>
    ''' Shows the stored notes in a dialog built with the "NOBUTTONS" argument and never writes
    ''' anything back. When "DoWeHaveNotes" is not "YES", a localized information message appears
    ''' instead and no dialog opens.
    ''' </summary>
    Public Sub OnShowNotes(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Not IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes") = "YES" Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0064_NO_AVAILABLE_NOTES & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim newMeasureFormat As String = ""

            Dim frmNotes As New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmNotes("NOBUTTONS", "A", Nothing)
            frmNotes.ImageList16 = ImageList16
            If IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes") = "YES" Then
                frmNotes.MeasureFormat = IQueryTableStyle.GetValue(Of String)("NotesText")
            Else
                frmNotes.MeasureFormat = ""
            End If

            frmNotes.SetButtonIcons()
            frmNotes.ShowDialog(Me)
            frmNotes.Close()
            frmNotes.Dispose()
            frmNotes = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user edit the table's notes text and saves it to the style store together with the
    ''' "DoWeHaveNotes" flag and the title icon.
    ''' </summary>
    Private Sub OnNotes(ByVal sender As Object, ByVal e As EventArgs)
        Dim newMeasureFormat As String = ""
        ' A Nothing sender is let through here; the cast below then gives a Nothing currentItem,
        ' and the method returns there.
        If sender Is Nothing Then
        ElseIf sender.GetType IsNot GetType(ToolStripMenuItem) Then
            Return
        End If

        Try
            Dim currentItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            If currentItem Is Nothing Then Return

            Dim errorBoxString As String = ""

            Dim frmNotes As New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmNotes("A", "A", Nothing)
            frmNotes.ImageList16 = ImageList16
            ' The dialog is prefilled from NotesText only when the flag is "YES", so text stored
            ' alongside "NO" is not shown.
            If IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes") = "YES" Then
                frmNotes.MeasureFormat = IQueryTableStyle.GetValue(Of String)("NotesText")
            Else
                frmNotes.MeasureFormat = ""
            End If

            frmNotes.SetButtonIcons()
            frmNotes.ShowDialog(Me)

            Dim cancelCalled As Boolean = False
            Select Case True
                Case frmNotes.DialogResult = Windows.Forms.DialogResult.OK
                    newMeasureFormat = frmNotes.MeasureFormat
                Case Else
                    cancelCalled = True
            End Select

            frmNotes.Close()
            frmNotes.Dispose()
            frmNotes = Nothing

            ' Returning here on cancel also skips CheckForNotes at the end of the method.
            If cancelCalled Then Return

            ' The text is tested after Trim, so whitespace-only input such as "   " counts as
            ' empty: NotesText is cleared, the flag becomes "NO" and the title icon is removed.
            If Not newMeasureFormat.Trim = "" Then
                ' json: NotesText = "bla bla bla"
                ' json: DoWeHaveNotes = "YES"|"NO"
                IQueryTableStyle.SetValue("NotesText", newMeasureFormat)
                IQueryTableStyle.SetValue("DoWeHaveNotes", "YES")
                SHTitle.ImageList = ImageList16
                ' SHTitle shows image 119 of ImageList16 while notes exist; the Else branch
                ' removes both the image and the list.
                SHTitle.Image = ImageList16.Images(119)
            Else
                IQueryTableStyle.SetValue("NotesText", "")
                IQueryTableStyle.SetValue("DoWeHaveNotes", "NO")
                SHTitle.ImageList = Nothing
                SHTitle.Image = Nothing
            End If

        Catch ex As Exception
        End Try

        ' Reached after a save or after an exception caught above, but not after any of the early
        ' returns.
        CheckForNotes()
    End Sub

    ''' <summary>
    ''' Toggles QueryTableResult.bMergeRows and stores the new state under "MergeRows" as the string
    ''' "TRUE" or "FALSE" before redisplaying the grid.
    ''' </summary>
    Private Sub OnUnmergeRowheaders(ByVal sender As Object, ByVal e As EventArgs)
        Dim newMeasureFormat As String = ""
        If sender Is Nothing Then
        ElseIf sender.GetType IsNot GetType(ToolStripMenuItem) Then
            Return
        End If

        Dim currentItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If currentItem Is Nothing Then Return

        ' Each call flips the current value, so two calls in a row restore the previous layout.
        QueryTableResult.bMergeRows = Not QueryTableResult.bMergeRows

        If QueryTableResult.bMergeRows Then
            IQueryTableStyle.SetValue("MergeRows", "TRUE")
        Else
            IQueryTableStyle.SetValue("MergeRows", "FALSE")
        End If

        QueryTableResult.DisplayMergeUnmerge(GridQueryControl, False)

        IfMiniActive()

        GridQueryResults.Col = mvarMouseCol
        ' Sets Redraw to True so the grid paints with the new layout.
        GridQueryResults.Redraw = True
    End Sub

#Region "MOLAP for MSolap80"
#End Region 'MOLAP for MSolap80

    Public Property TableOperationsList() As List(Of String)
        Get
            Return mvarTableOperationsList
        End Get
        Set(ByVal value As List(Of String))
            mvarTableOperationsList = value
        End Set
    End Property
    Public Property TableOperationsBaseMDX() As String
        Get
            Return mvarTableOperationsBaseMDX
        End Get
        Set(ByVal value As String)
            mvarTableOperationsBaseMDX = value
        End Set
    End Property
    ''' <summary>
    ''' Copies the designer's operation list and base MDX onto this instance. When a style store is
    ''' attached, it also writes both values into it; otherwise they live only in the properties.
    ''' The parameters hide the properties of the same name, so Me. selects the properties.
    ''' </summary>
    Public Sub SetTableOperationsFromDesigner(ByVal TableOperationsList As List(Of String), ByVal TableOperationsBaseMDX As String)
        Dim tableOpBaseMdx As String = TableOperationsBaseMDX
        Me.TableOperationsList = TableOperationsList
        Me.TableOperationsBaseMDX = tableOpBaseMdx
        If Not IQueryTableStyle Is Nothing Then
            IQueryTableStyle.SetValue("TableOperationsBaseMDX", tableOpBaseMdx)
            IQueryTableStyle.SetValue("TableOperationsList", TableOperationsList)
        End If
    End Sub

    ''' <summary>
    ''' Accepts row and column pivot definitions from the designer as three-level string-keyed
    ''' dictionaries. It always marks the table as a pivot, both in IsPivotTable and in
    ''' isDesignerPivot.
    ''' </summary>
    Public Sub SetPivotFromDesigner(ByVal PivotHr As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))), ByVal PivotHc As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))
        Me.PivotHrows = PivotHr
        Me.PivotHcolumns = PivotHc
        Me.IsPivotTable = True
        Me.isDesignerPivot = True
    End Sub

    ''' <summary>
    ''' Unlike SetPivotFromDesigner, this lets the designer choose pivot or mixed mode and copies
    ''' each flag into its matching isDesigner field.
    ''' </summary>
    Public Sub SetTableModFromDesigner(ByVal PivotHr As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))), ByVal PivotHc As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))),
                                        ByVal IsItPivotTable As Boolean, ByVal IsItMixedTable As Boolean)
        Me.PivotHrows = PivotHr
        Me.PivotHcolumns = PivotHc

        Me.IsPivotTable = IsItPivotTable
        Me.isDesignerPivot = IsItPivotTable
        Me.IsMixedTable = IsItMixedTable
        Me.isDesignerMixed = IsItMixedTable
        ' IsMixedTable has just been set to IsItMixedTable, so this tests the two arguments. For
        ' example, False and False clears both pivot dictionaries, while True and False keeps
        ' them.
        If IsItPivotTable OrElse IsMixedTable Then
            'Nothing
        Else
            PivotHrows.Clear()
            PivotHcolumns.Clear()
        End If
    End Sub
End Class


End Namespace
