' Builds and runs follow-up MDX queries from a context-menu click on a table cell, keeping only
' the top or bottom row members ranked by that cell's column members and measure. Each handler
' reads a count or percentage from the clicked item's text or from a dialog. It then rebuilds a
' SELECT from the current QueryTableResult's axes and its WITH, WHERE and cell-properties clauses.
' Before passing the text to ExecuteInternalQuery, it replaces mvarQueryInternalBase with a new
' Isolates history entry. The three handlers differ only in the ranking function (TopCount,
' BottomCount, TopPercent), dialog setup and history labels.
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext


Imports System.Threading.Thread
Imports Microsoft.AnalysisServices.AdomdClient

Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimensions

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports System.Security.Permissions


Imports GarroTix.IEnumerableExtensions.IEnumerableExtension





Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
  Inherits CubePlayerBaseSource


#Region "Isolated Best & worst"


  ''' <summary>
  ''' Handles the "best N" choice by keeping on the row axis the N members with the highest values
  ''' for the clicked cell. Nothing happens when sender is not exactly a ToolStripMenuItem or the
  ''' Tag is not exactly a QueryTableCell, because GetType Is rejects subclasses as well as other
  ''' types.
  ''' </summary>
  Private Sub OnIsolateCellBest(ByVal sender As Object, ByVal MyEvent As System.EventArgs)
    Dim Parent As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
    Dim NewQuery As String = ""
    ' The default of 10 stands when the item text matches none of the cases, so an unrecognized
    ' item still runs a top-10 query.
    Dim value = 10
    If sender Is Nothing Then Return
    If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Return
    Dim item = CType(sender, ToolStripMenuItem)
    If item Is Nothing Then Return
    If item.Tag Is Nothing Then Return
    If item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
      Parent = CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
      Select Case item.Text
        Case "5" : value = 5
        Case "10" : value = 10
        Case "15" : value = 15
        Case "20" : value = 20
        Case "25" : value = 25

        ' The "more options" entry asks the user for a count. Value is zeroed first, so cancelling
        ' the dialog (DialogOk false) leaves 0 and the handler exits at the next check. For
        ' example, OK with Index 7 gives TopCount(...,7,...).
        Case My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS
          value = 0
          Dim dlg As New DialogSelectLag
          dlg.Text = My.Resources.CubePlayerLocalization.MENU_BEST
          dlg.ShowDialog()
          If dlg.DialogOk = True Then value = dlg.Index
          dlg.Close()
          dlg.Dispose()
          dlg = Nothing
      End Select
      If value = 0 Then Exit Sub
      Dim HeadersColumns As String = ""
      Dim DimObjectColumns As String = ""
      Dim HeadersRows As String = ""
      Dim DimObjectRows As String = ""
      ' Axis 0 supplies the column set and its property list, and axis 1 supplies the row set and
      ' its property list. For the row pair, HeadersRows receives the set without properties and
      ' DimObjectRows receives the properties, the reverse of how the column pair is named.
      If Me.QueryTableResult.QueryAxisObjects.Count > 0 Then
        DimObjectColumns = Me.QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
        HeadersColumns += Me.QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
      End If
      If Me.QueryTableResult.QueryAxisObjects.Count > 1 Then
        HeadersRows = Me.QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
        DimObjectRows += Me.QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
      End If
      ' Both a column set and a row set are required. With fewer than two axes, or an empty string
      ' on either, the handler exits without querying.
      If HeadersRows <> "" AndAlso DimObjectColumns <> "" Then
        ' Tokens are joined with "|" and the whole string goes through
        ' CommonRoutines.OptimizeMdxCommand below. For value 10 the shape is WITH|w|SELECT|cols|ON
        ' AXIS(0)|,|TopCount|(|rows|,|10|,|(tuple)|)|ON AXIS(1)|FROM|cube|WHERE|where. NON EMPTY
        ' and DIMENSION PROPERTIES tokens are inserted only when the current result has them.
        If Me.QueryTableResult.WithClause <> "" Then NewQuery += "WITH|" & Me.QueryTableResult.WithClause & "|"
        NewQuery += "SELECT|"
        ' NON EMPTY is carried over per axis from the current result, so the isolated view keeps
        ' the same empty-row and empty-column behavior.
        If Me.QueryTableResult.IsNonEmptyDefinedOnColumn Then
          NewQuery += "NON EMPTY|"
        End If
        NewQuery += DimObjectColumns & "|"
        If HeadersColumns <> "" Then
          NewQuery += "DIMENSION PROPERTIES|"
          NewQuery += HeadersColumns & "|"
        End If
        NewQuery += "ON AXIS(0)|"
        NewQuery += ",|"
        If Me.QueryTableResult.IsNonEmptyDefinedOnRow Then
          NewQuery += "NON EMPTY|"
        End If
        NewQuery += "TopCount|"
        NewQuery += "(|"
        NewQuery += HeadersRows & "|"
        NewQuery += ",|"
        NewQuery += value.ToString & "|"

        NewQuery += ",|"
        ' The ranking expression is a tuple of the clicked cell's column-axis members
        ' (TableAxisIndex 0) followed by its measure. For example, axis-0 members [A] and [B], a
        ' row member [R] and measure [M] yield ([A],[B],[M]). Row members are left out so the
        ' tuple is evaluated for each row member being ranked.
        Dim Members = Parent.CellMembers
        Dim MiembroInIsolate As String = ""
        ' Only an object of exactly type QueryTableParserMembers is read. A null CellMembers or
        ' any other type leaves the tuple as just the measure, e.g. ([M]).
        If Not Members Is Nothing AndAlso Members.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) Then
          Dim membersCollection = CType(Members, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
          If membersCollection.Count > 0 Then
            For Each Iterator In membersCollection
              If Iterator.TableAxisIndex = 0 Then
                If MiembroInIsolate <> "" Then
                  MiembroInIsolate += ","
                End If
                MiembroInIsolate += Iterator.UniqueName
              End If
            Next
          End If
        End If
        ' The comma is added only when at least one member was written, so the tuple never starts
        ' with a separator.
        If MiembroInIsolate <> "" Then
          MiembroInIsolate += ","
        End If
        MiembroInIsolate += Parent.CellMeasure
        NewQuery += "(" & MiembroInIsolate & ")|"

        NewQuery += ")|"
        If DimObjectRows <> "" Then
          NewQuery += "DIMENSION PROPERTIES|"
          NewQuery += DimObjectRows & "|"
        End If
        NewQuery += "ON AXIS(1)|"
        NewQuery += "FROM|"
        NewQuery += Me.QueryTableResult.CubeName & "|"
        ' WHERE and its clause end without a trailing "|", unlike every other token appended here.
        If Me.QueryTableResult.WhereClause <> "" Then
          NewQuery += "WHERE|" & Me.QueryTableResult.WhereClause
        End If
        NewQuery = CommonRoutines.OptimizeMdxCommand(NewQuery)
      Else
        Exit Sub
      End If
      If NewQuery <> "" Then
        ' CELL PROPERTIES is appended after OptimizeMdxCommand, separated by two CR/LF pairs, so
        ' that function never receives this clause.
        If Me.QueryTableResult.CellPropertiesClause <> "" Then NewQuery += Chr(13) & Chr(10) & Chr(13) & Chr(10) & "CELL PROPERTIES" & Chr(13) & Chr(10) & Me.QueryTableResult.CellPropertiesClause

        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
        ' The history entry is created from mvarQueryHistories.Parent with the Isolates drill type
        ' and filled in before ExecuteInternalQuery runs, so the entry describing this query is in
        ' place during that call. FriendlyName joins the localized isolate and best labels with
        ' the count, e.g. label-label(10).
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.Isolates)
        mvarQueryInternalBase.ShortName = "Best"
        mvarQueryInternalBase.ItemUniqueName = "Best"
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_ISOLATE & "-" & My.Resources.CubePlayerLocalization.MENU_BEST & "(" & value.ToString & ")"
        ExecuteInternalQuery(NewQuery, False)
      End If

    End If
  End Sub


  ''' <summary>
  ''' Same flow as OnIsolateCellBest but ranks with BottomCount, keeping the N row members with the
  ''' lowest values of the cell's tuple. The dialog caption and history labels use the worst
  ''' wording.
  ''' </summary>
  Private Sub OnIsolateCellWorst(ByVal sender As Object, ByVal MyEvent As System.EventArgs)
    Dim Parent As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
    Dim NewQuery As String = ""
    Dim value = 10
    If sender Is Nothing Then Return
    If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Return
    Dim item = CType(sender, ToolStripMenuItem)
    If item Is Nothing Then Return
    If item.Tag Is Nothing Then Return
    If item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
      Parent = CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
      Select Case item.Text
        Case "5" : value = 5
        Case "10" : value = 10
        Case "15" : value = 15
        Case "20" : value = 20
        Case "25" : value = 25

        Case My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS
          value = 0
          ' The dialog is closed and disposed right after Index is read; only the chosen value
          ' outlives it.
          Dim dlg As New DialogSelectLag
          dlg.Text = My.Resources.CubePlayerLocalization.MENU_WORST
          dlg.ShowDialog()
          If dlg.DialogOk = True Then value = dlg.Index
          dlg.Close()
          dlg.Dispose()
          dlg = Nothing
      End Select
      If value = 0 Then Exit Sub
      Dim HeadersColumns As String = ""
      Dim DimObjectColumns As String = ""
      Dim HeadersRows As String = ""
      Dim DimObjectRows As String = ""
      If Me.QueryTableResult.QueryAxisObjects.Count > 0 Then
        DimObjectColumns = Me.QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
        HeadersColumns += Me.QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
      End If
      If Me.QueryTableResult.QueryAxisObjects.Count > 1 Then
        HeadersRows = Me.QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
        DimObjectRows += Me.QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
      End If
      If HeadersRows <> "" AndAlso DimObjectColumns <> "" Then
        If Me.QueryTableResult.WithClause <> "" Then NewQuery += "WITH|" & Me.QueryTableResult.WithClause & "|"
        NewQuery += "SELECT|"
        If Me.QueryTableResult.IsNonEmptyDefinedOnColumn Then
          NewQuery += "NON EMPTY|"
        End If
        NewQuery += DimObjectColumns & "|"
        If HeadersColumns <> "" Then
          NewQuery += "DIMENSION PROPERTIES|"
          NewQuery += HeadersColumns & "|"
        End If
        NewQuery += "ON AXIS(0)|"
        NewQuery += ",|"
        If Me.QueryTableResult.IsNonEmptyDefinedOnRow Then
          NewQuery += "NON EMPTY|"
        End If
        ' BottomCount is the only change in query text from the best variant; the count, tuple and
        ' surrounding clauses are built identically.
        NewQuery += "BottomCount|"
        NewQuery += "(|"
        NewQuery += HeadersRows & "|"
        NewQuery += ",|"
        NewQuery += value.ToString & "|"

        NewQuery += ",|"
        Dim Members = Parent.CellMembers
        Dim MiembroInIsolate As String = ""
        If Not Members Is Nothing AndAlso Members.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) Then
          Dim membersCollection = CType(Members, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
          If membersCollection.Count > 0 Then
            For Each Iterator In membersCollection
              If Iterator.TableAxisIndex = 0 Then
                If MiembroInIsolate <> "" Then
                  MiembroInIsolate += ","
                End If
                MiembroInIsolate += Iterator.UniqueName
              End If
            Next
          End If
        End If
        If MiembroInIsolate <> "" Then
          MiembroInIsolate += ","
        End If
        ' The measure is always last in the tuple, and with no axis-0 members it stands alone.
        MiembroInIsolate += Parent.CellMeasure
        NewQuery += "(" & MiembroInIsolate & ")|"

        NewQuery += ")|"
        If DimObjectRows <> "" Then
          NewQuery += "DIMENSION PROPERTIES|"
          NewQuery += DimObjectRows & "|"
        End If
        NewQuery += "ON AXIS(1)|"
        NewQuery += "FROM|"
        NewQuery += Me.QueryTableResult.CubeName & "|"
        If Me.QueryTableResult.WhereClause <> "" Then
          NewQuery += "WHERE|" & Me.QueryTableResult.WhereClause
        End If
        NewQuery = CommonRoutines.OptimizeMdxCommand(NewQuery)
      Else
        Exit Sub
      End If
      If NewQuery <> "" Then
        If Me.QueryTableResult.CellPropertiesClause <> "" Then NewQuery += Chr(13) & Chr(10) & Chr(13) & Chr(10) & "CELL PROPERTIES" & Chr(13) & Chr(10) & Me.QueryTableResult.CellPropertiesClause

        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.Isolates)
        ' The "Worst" labels let this entry be told apart from the best variant's entries in
        ' history.
        mvarQueryInternalBase.ShortName = "Worst"
        mvarQueryInternalBase.ItemUniqueName = "Worst"
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_ISOLATE & "-" & My.Resources.CubePlayerLocalization.MENU_WORST & "(" & value.ToString & ")"
        ExecuteInternalQuery(NewQuery, False)
      End If

    End If
  End Sub

  ''' <summary>
  ''' Percent variant of OnIsolateCellBest: TopPercent keeps the highest-valued row members whose
  ''' values together reach the given percentage of the total for the cell's tuple. Preset items 5
  ''' to 25 are read as percentages rather than counts.
  ''' </summary>
  Private Sub OnIsolateCellBestPercent(ByVal sender As Object, ByVal MyEvent As System.EventArgs)
    Dim Parent As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
    Dim NewQuery As String = ""
    Dim value = 10
    If sender Is Nothing Then Return
    If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Return
    Dim item = CType(sender, ToolStripMenuItem)
    If item Is Nothing Then Return
    If item.Tag Is Nothing Then Return
    If item.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
      Parent = CType(item.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
      Select Case item.Text
        Case "5" : value = 5
        Case "10" : value = 10
        Case "15" : value = 15
        Case "20" : value = 20
        Case "25" : value = 25

        Case My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS
          value = 0
          Dim dlg As New DialogSelectLag
          dlg.Text = My.Resources.CubePlayerLocalization.MENU_BEST
          ' The count dialog is reused for percentages: its label shows "%" and its numeric input
          ' is capped at 100.
          dlg.LabelPeriods.Text = "%"
          dlg.NUDIndex.Maximum = 100
          dlg.ShowDialog()
          If dlg.DialogOk = True Then value = dlg.Index
          dlg.Close()
          dlg.Dispose()
          dlg = Nothing
      End Select
      If value = 0 Then Exit Sub
      Dim HeadersColumns As String = ""
      Dim DimObjectColumns As String = ""
      Dim HeadersRows As String = ""
      Dim DimObjectRows As String = ""
      If Me.QueryTableResult.QueryAxisObjects.Count > 0 Then
        DimObjectColumns = Me.QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
        HeadersColumns += Me.QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
      End If
      If Me.QueryTableResult.QueryAxisObjects.Count > 1 Then
        HeadersRows = Me.QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
        DimObjectRows += Me.QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
      End If
      If HeadersRows <> "" AndAlso DimObjectColumns <> "" Then
        If Me.QueryTableResult.WithClause <> "" Then NewQuery += "WITH|" & Me.QueryTableResult.WithClause & "|"
        NewQuery += "SELECT|"
        If Me.QueryTableResult.IsNonEmptyDefinedOnColumn Then
          NewQuery += "NON EMPTY|"
        End If
        NewQuery += DimObjectColumns & "|"
        If HeadersColumns <> "" Then
          NewQuery += "DIMENSION PROPERTIES|"
          NewQuery += HeadersColumns & "|"
        End If
        NewQuery += "ON AXIS(0)|"
        NewQuery += ",|"
        If Me.QueryTableResult.IsNonEmptyDefinedOnRow Then
          NewQuery += "NON EMPTY|"
        End If
        ' For example, value 20 gives TopPercent(|rows|,|20|,|(tuple)|), returning the top row
        ' members that together cover 20% of the tuple's total.
        NewQuery += "TopPercent|"
        NewQuery += "(|"
        NewQuery += HeadersRows & "|"
        NewQuery += ",|"
        NewQuery += value.ToString & "|"

        NewQuery += ",|"
        Dim Members = Parent.CellMembers
        Dim MiembroInIsolate As String = ""
        If Not Members Is Nothing AndAlso Members.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) Then
          Dim membersCollection = CType(Members, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
          If membersCollection.Count > 0 Then
            For Each Iterator In membersCollection
              If Iterator.TableAxisIndex = 0 Then
                If MiembroInIsolate <> "" Then
                  MiembroInIsolate += ","
                End If
                MiembroInIsolate += Iterator.UniqueName
              End If
            Next
          End If
        End If
        If MiembroInIsolate <> "" Then
          MiembroInIsolate += ","
        End If
        MiembroInIsolate += Parent.CellMeasure
        NewQuery += "(" & MiembroInIsolate & ")|"

        NewQuery += ")|"
        If DimObjectRows <> "" Then
          NewQuery += "DIMENSION PROPERTIES|"
          NewQuery += DimObjectRows & "|"
        End If
        NewQuery += "ON AXIS(1)|"
        NewQuery += "FROM|"
        NewQuery += Me.QueryTableResult.CubeName & "|"
        If Me.QueryTableResult.WhereClause <> "" Then
          NewQuery += "WHERE|" & Me.QueryTableResult.WhereClause
        End If
        NewQuery = CommonRoutines.OptimizeMdxCommand(NewQuery)
      Else
        Exit Sub
      End If
      If NewQuery <> "" Then
        If Me.QueryTableResult.CellPropertiesClause <> "" Then NewQuery += Chr(13) & Chr(10) & Chr(13) & Chr(10) & "CELL PROPERTIES" & Chr(13) & Chr(10) & Me.QueryTableResult.CellPropertiesClause

        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.Isolates)
        ' ShortName and ItemUniqueName are the same "Best" used by the count variant. Only
        ' FriendlyName marks this as a percentage, by inserting "%" before the parenthesis, e.g.
        ' label-label%(20).
        mvarQueryInternalBase.ShortName = "Best"
        mvarQueryInternalBase.ItemUniqueName = "Best"
        mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_ISOLATE & "-" & My.Resources.CubePlayerLocalization.MENU_BEST & "%" & "(" & value.ToString & ")"
        ExecuteInternalQuery(NewQuery, False)
      End If

    End If
  End Sub
#End Region

End Class
End Namespace
