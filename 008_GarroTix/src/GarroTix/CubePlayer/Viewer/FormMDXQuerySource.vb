' Holds the state of a dockable, savable form for editing MDX queries, with fields for the query
' editor, dimension tab pages, find and replace, an IntelliSense form, batch splitting and caret
' offsets. The shown logic is the Dispose override, which runs only on the disposing path. It
' empties the tab popup menu and releases the four dimension sources and the dimension browser. It
' then disposes any asynchronous query kept in the Cancel button's Tag, then the designer
' components. Base disposal runs last, whatever happened before it.
Imports GarroTix.Utility.Documents
Imports GarroTix.DockingManager
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Objects
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
Imports GarroTix.Utility.ExtensionHelper

Imports System.Collections.Generic
Imports System.Ext.Text
Imports GarroTix.Utility

Namespace GarroTix.CubePlayer.Viewer
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormMDXQuerySource
    Inherits GarroTix.DockingManager.DockContent
    Implements ISavableDocument

    ''' <summary>
    ''' Designer component container, released near the end of Dispose when it is not Nothing.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Private mvarFormatString As String
    Private mvarQueryEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
    Private mvarPageStandardDimensions As GarroTix.Controls.ControlBase.SuperTabPage
    Private mvarPageTimeDimensions As GarroTix.Controls.ControlBase.SuperTabPage
    Private mvarPageMeasures As GarroTix.Controls.ControlBase.SuperTabPage
    Private mvarPageNamedSets As GarroTix.Controls.ControlBase.SuperTabPage

    Private mvarFindNextRegex As System.Text.RegularExpressions.Regex
    Private mvarFindNextStartPos As Integer

    Private mvarFindString As String
    Private mvarReplaceString As String

    Private mvarClipBoardFile As String

    Private mvarIntelliSenseForm As FormMdxIntelliSense

    Private mjere As System.Collections.Generic.Dictionary(Of String, String)
    Private kalkuliraneMjere As System.Collections.Generic.Dictionary(Of String, String)
    Private listadimenzija As System.Collections.Generic.Dictionary(Of String, String)

    Public TekstD, TekstL As String
    Public TrenutnaL, TrenutnaC As Integer

    Private NemojProvjeravati As Boolean
    Private IntellisenseProvjerio As Boolean

    Private mvarLastTab As String
    Private intelEnabled As Boolean
    Public isAutoCheckSyntax As Boolean
    Private mvarCancelled As Boolean
    Private mvarSelectedText As String

    Private LastTextToInsert As String
    Private LastTextLeftT1 As String
    Private LastTextRightT2 As String
    Private LastRB As String

    Private NumberOfChange As Integer
    Private IsItReplaceAll As Boolean

    'Deklaracije za Querry Batch

    Public IsClosing As Boolean 'the FromMDXQuerySource IsClosing bool allways when window is closing so querybathmanager class can check if this form is realy quering manager , or is window just closing

    Private BatchJobSeparator As String

    Public ErrorStartCounter As Integer

    Private MDXcommandOffset As Integer
    Private MDXdio As String

    Private MDXindex As Integer
    Private MDXstart As Integer
    Private MDXend As Integer
    Private MDXArrayPublic() As String 'This is used to determine what row user can manipulate AND
    Private DoWeHaveCPGOSeparator As Boolean

    'deklaracije za Querry Batch

    Private mvarSelectedListItem As System.Windows.Forms.ListViewItem
    Private mvarOldMdx As String
    Private caretLine As Integer
    Private TrenutniOffsetOld As Integer
    Private TrenutniOffset As Integer
    Private TrenutniOffsetLow As Integer
    Private TrenutniOffsetHigh As Integer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The outer Catch is empty, so an exception from any cleanup step stops the remaining
        ' steps silently. The Finally still hands control to the base class.
        Try
            ' With disposing False, none of the owned objects below are touched and only
            ' MyBase.Dispose runs.
            If disposing Then
                ' The menu items are cleared only when the collection exists and holds at least
                ' one entry, so an empty menu is left as it is.
                If Not Me.TabPagePopupMenu.Items Is Nothing Then
                    If Me.TabPagePopupMenu.Items.Count > 0 Then
                        Me.TabPagePopupMenu.Items.Clear()
                    End If
                End If
                ' Each source is disposed and then set to Nothing. A repeated Dispose call then
                ' fails the Nothing check and skips it rather than disposing it twice.
                If Not Me.mvarStandardDimensionSource Is Nothing Then
                    Me.mvarStandardDimensionSource.Dispose()
                    Me.mvarStandardDimensionSource = Nothing
                End If
                If Not Me.mvarTimeDimensionSource Is Nothing Then
                    Me.mvarTimeDimensionSource.Dispose()
                    Me.mvarTimeDimensionSource = Nothing
                End If
                If Not Me.mvarMeasureDimensionSource Is Nothing Then
                    Me.mvarMeasureDimensionSource.Dispose()
                    Me.mvarMeasureDimensionSource = Nothing
                End If
                If Not Me.mvarNamedSetDimensionSource Is Nothing Then
                    Me.mvarNamedSetDimensionSource.Dispose()
                    Me.mvarNamedSetDimensionSource = Nothing
                End If
                ' The dimension browser follows the same dispose-then-Nothing pattern as the four
                ' dimension sources above.
                If Not Me.mvarTabDimensionBrowser Is Nothing Then
                    Me.mvarTabDimensionBrowser.Dispose()
                    Me.mvarTabDimensionBrowser = Nothing
                End If
                ' This inner Try keeps a failure while releasing the asynchronous query from
                ' skipping the components cleanup that follows.
                Try
                    If Not Me.ButtonCancel.Tag Is Nothing Then
                        ' Tag is typed Object, and GetType Is compares exact types. A Tag holding
                        ' some other type is ignored, and so is an instance of a type derived from
                        ' CPAsynQuery. Only an exact CPAsynQuery is disposed.
                        If Me.ButtonCancel.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery) Then
                            Dim lvarAsynQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery
                            lvarAsynQuery = CType(Me.ButtonCancel.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery)
                            lvarAsynQuery.Dispose()
                            lvarAsynQuery = Nothing
                        End If
                    End If
                Catch ex As Exception
                End Try
                ' Components are disposed after every owned object above, and only when the
                ' designer created the container.
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception
        Finally
            ' Placed in Finally so the base DockContent cleanup runs even when the outer Catch has
            ' swallowed an exception.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
