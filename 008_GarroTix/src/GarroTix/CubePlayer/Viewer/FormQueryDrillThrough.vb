' Shows the rows behind an action in a dockable window: a top bar with a row count and a Run
' button sits above a ControlDrillThrough that fills the rest. Each public constructor keeps one
' source (a dashboard panel, designer or editor) and leaves the other two Nothing. Run reads the
' count and hands it, with bIsDrillThrough, to the control, which then runs either the
' drill-through or the set query. The main form's table commands pass straight through to the
' control, which does all of the grid work.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The document window of a drill-through (or action) result: the rows of the action's query in
''' a ControlDrillThrough, with the number of rows to fetch above it. It keeps the query editor,
''' designer or dashboard panel it was started from, so that the result can be saved as a query.
''' The table commands of the main form are handed on to the control.
''' </summary>
Public Class FormQueryDrillThrough
    Inherits GarroTix.DockingManager.DockContent

    Public mvarQueryEditor As Solutions.QueryEditor
    Public mvarQueryDesigner As Solutions.QueryDesigner
    Public mvarQueryPanel As Solutions.QueryDashBoardPanel
    ''' <summary>True for a drill-through; False for an action whose rows are a set value.</summary>
    Public bIsDrillThrough As Boolean
    Public WithEvents ControlDrillThrough As ControlDrillThrough
    ''' <summary>
    ''' The box keeps the row count between 1 and 1,000,000 by itself, so ExecuteQuery needs no
    ''' range check; the count starts at 1000 until the user changes it.
    ''' </summary>
    Public ReadOnly NUDRows As New NumericUpDown With {.Minimum = 1, .Maximum = 1000000, .Value = 1000, .Width = 90}
    Private WithEvents ButtonRun As New Button With {.Text = "Run", .AutoSize = True}
    Private ReadOnly mvarAction As Server.Action
    Private mvarLastTab As String = ""

    ''' <summary>
    ''' Builds the layout for every public constructor, which all reach it through Me.New, so the
    ''' action is stored before any source is set.
    ''' </summary>
    Private Sub New(ByVal MyAction As Server.Action)
        mvarAction = MyAction
        ControlDrillThrough = New ControlDrillThrough With {.Dock = DockStyle.Fill}
        Dim top As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        top.Controls.Add(New Label With {.Text = "Rows:", .AutoSize = True, .Anchor = AnchorStyles.Left})
        top.Controls.Add(NUDRows)
        top.Controls.Add(ButtonRun)
        ' The grid is added before the top bar so that the bar is docked first and the grid fills
        ' only the space left below it; in the reverse order the grid would lie under the bar.
        Me.Controls.Add(ControlDrillThrough)
        Me.Controls.Add(top)
    End Sub

    Public Sub New(ByVal MyAction As Server.Action, ByVal MyQueryPanel As Solutions.QueryDashBoardPanel)
        Me.New(MyAction)
        mvarQueryPanel = MyQueryPanel
    End Sub

    Public Sub New(ByVal MyAction As Server.Action, ByVal MyQueryDesigner As Solutions.QueryDesigner)
        Me.New(MyAction)
        mvarQueryDesigner = MyQueryDesigner
    End Sub

    Public Sub New(ByVal MyAction As Server.Action, ByVal MyQueryEditor As Solutions.QueryEditor)
        Me.New(MyAction)
        mvarQueryEditor = MyQueryEditor
    End Sub

    ''' <summary>The action whose rows are shown.</summary>
    Public ReadOnly Property Action() As Server.Action
        Get
            Return mvarAction
        End Get
    End Property

    ''' <summary>
    ''' This value is only held for the caller; nothing in this class reads it.
    ''' </summary>
    Public Property LastTab() As String
        Get
            Return mvarLastTab
        End Get
        Set(ByVal value As String)
            mvarLastTab = value
        End Set
    End Property

    ''' <summary>Runs the action's query for the number of rows in NUDRows.</summary>
    Public Sub ExecuteQuery()
        ' With the default value, maxCount is 1000, which becomes the control's MaxNUDnumber and
        ' is also passed as the row limit of the query.
        Dim maxCount As Integer = CInt(NUDRows.Value)
        ControlDrillThrough.MaxNUDnumber = maxCount
        ' The flag is copied again on every run, so it only has to be set before ExecuteQuery, and
        ' a later change takes effect at the next run.
        ControlDrillThrough.bIsDrillThrough = bIsDrillThrough
        If bIsDrillThrough Then
            ControlDrillThrough.ExecuteQuery_DrillThrough(mvarAction, maxCount)
        Else
            ControlDrillThrough.ExecuteQuery(mvarAction, maxCount)
        End If
    End Sub

    Private Sub OnButtonRunClick(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonRun.Click
        ' Finally resets the cursor when the query fails, but the exception still leaves this
        ' handler.
        Me.Cursor = Cursors.WaitCursor
        Try
            ExecuteQuery()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Public ReadOnly Property IsTableDisplayEnabled() As Boolean
        Get
            Return ControlDrillThrough.IsTableDisplayEnabled
        End Get
    End Property

    Public ReadOnly Property IsTableExceptionEnabled() As Boolean
        Get
            Return ControlDrillThrough.IsTableDisplayEnabled
        End Get
    End Property

    Public ReadOnly Property IsTableShowAsEnabled() As Boolean
        Get
            Return ControlDrillThrough.IsTableDisplayEnabled
        End Get
    End Property

    Public Sub OnClose(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    Public Sub OnTableExceptions(ByVal sender As Object, ByVal e As EventArgs)
        ControlDrillThrough.OnMenuTableDefineExceptions(sender, e)
    End Sub

    Public Sub OnTableOrganizeMembers()
        ' This command has no sender of its own, so Nothing and an empty EventArgs are passed on.
        ControlDrillThrough.OnOrganizeMembers(Nothing, EventArgs.Empty)
    End Sub

    Public Sub OnTableShowAsAverage(ByVal sender As Object, ByVal e As EventArgs)
        ControlDrillThrough.OnTableShowAsAverage(sender, e)
    End Sub

    Public Sub OnTableShowAsMaxMin(ByVal sender As Object, ByVal e As EventArgs)
        ControlDrillThrough.OnTableShowAsMaxMin(sender, e)
    End Sub

    Public Sub OnTableShowAsNormal(ByVal sender As Object, ByVal e As EventArgs)
        ControlDrillThrough.OnTableShowAsNormal(sender, e)
    End Sub

    Public Sub OnTableShowAsPercentSeries(ByVal sender As Object, ByVal e As EventArgs)
        ControlDrillThrough.OnTableShowAsPercentSeries(sender, e)
    End Sub

    Public Sub OnTableShowAsPercentSet(ByVal sender As Object, ByVal e As EventArgs)
        ControlDrillThrough.ShowPercentSeries(ControlDrillThrough.GridQueryResults)
    End Sub

    Public Sub OnTableShowAsSumsBottom(ByVal sender As Object, ByVal e As EventArgs)
        ControlDrillThrough.OnMenuTableResultsDisplaySumsBottom(sender, e)
    End Sub

End Class

End Namespace
