' Lays out ParamCell controls in a two-column TableLayoutPanel, built from a string array that
' holds a name and a value for each parameter. Setting Parameters rebuilds the whole table: the
' old cells are unhooked and disposed, then new ones are created, sized and colored. Each new
' cell's click is forwarded through this control's own ParamButtonClicked event, so a host
' subscribes in one place. GetExpectedHeight gives 28 pixels per display row, so a host can size
' the control before layout.
Imports System.Windows.Forms.Design
Imports System.Drawing.Design
Imports System.ComponentModel
Public Class ParamDisplay

  ''' <summary>
  ''' Expected shape is (n, 2), holding a name and a value for each parameter, so Length / 2 gives
  ''' n.
  ''' </summary>
  Dim params(,) As String

  Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  ''' <summary>
  ''' The setter rebuilds at once; setting Nothing leaves the existing cells in place.
  ''' </summary>
  Public Property Parameters() As String(,)
    Set(ByVal value As String(,))
      params = value
      InitParams()
    End Set
    Get
      Return params
    End Get
  End Property

  Private Sub InitParams()
    ' Suspending layout lets the panel lay out once after all cells are swapped, instead of once
    ' per change.
    Me.SuspendLayout()
    ' Init table
    If params IsNot Nothing Then
      Dim column, row As Integer
      Dim rownr As Integer = 0
      TableLayoutPanelParams.GrowStyle = TableLayoutPanelGrowStyle.AddRows
      ' `/` divides as floating point and the result is rounded to Integer, so 6 parameters give
      ' Length 12 and a rowCount of 6.
      Dim rowCount As Integer = params.Length / 2
      TableLayoutPanelParams.CellBorderStyle = TableLayoutPanelCellBorderStyle.None

      TableLayoutPanelParams.RowCount = 0
      ' Two cells share a row, but 5 parameters give 2.5, which rounds to 2, so AddRows above lets
      ' the panel grow a row for the fifth cell.
      TableLayoutPanelParams.RowCount = rowCount / 2
      ' A single parameter gives 0.5, which rounds to 0 rows, so the count is forced to 1.
      If rowCount = 1 Then
        TableLayoutPanelParams.RowCount = 1
      End If
      ' The controls are copied out before Clear so the loop does not walk a collection that
      ' changes, and handlers are removed so disposed cells no longer forward clicks.
      Dim oldControls(TableLayoutPanelParams.Controls.Count - 1) As Control
      TableLayoutPanelParams.Controls.CopyTo(oldControls, 0)
      TableLayoutPanelParams.Controls.Clear()
      For Each oldControl As Control In oldControls
        Dim oldCell As ParamCell = TryCast(oldControl, ParamCell)
        If oldCell IsNot Nothing Then
          RemoveHandler oldCell.ParamButtonClicked, AddressOf OnParamButtonClicked
          oldCell.Dispose()
        End If
      Next
      TableLayoutPanelParams.RowStyles.Clear()
      'asign values to first two cells
      For rownr = 0 To rowCount - 1
        Dim newCell As New ParamCell
        newCell.ParamName = params(rownr, 0)
        newCell.ParamValue = params(rownr, 1)
        TableLayoutPanelParams.Controls.Add(newCell, column, row)
        ' One style is added per cell, not per row, and each takes 100 / RowCount percent, so with
        ' 3 rows each style is 33.3.
        TableLayoutPanelParams.RowStyles.Add(New RowStyle(SizeType.Percent, 100 / TableLayoutPanelParams.RowCount))
        newCell.Dock = DockStyle.Fill
        newCell.Padding = New Windows.Forms.Padding(0)
        newCell.Margin = New Windows.Forms.Padding(0)
        ' Each cell sizes its own name column from its own text, so the column widths can differ
        ' from cell to cell.
        newCell.SetTextWidth(newCell.TextWidth)
        InitColors(newCell.ButtonParamName)
        AddHandler newCell.ParamButtonClicked, AddressOf OnParamButtonClicked

        ' Cells fill left then right: cell k goes to column k Mod 2 and row k \ 2.
        column += 1
        If column = 2 Then
          column = 0
          row += 1 ' add row
        End If
      Next
    End If
    Me.ResumeLayout()
  End Sub

  ''' <summary>
  ''' Uses a different palette from ParamCell: Light and Silver give light grey with black text,
  ''' while the default Office renderer and unknown renderers give AliceBlue.
  ''' </summary>
  Private Sub InitColors(ByRef paramButton As CubesPlayer.GlassButton)
    Try
      Select Case True
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer))
          paramButton.BackColor = System.Drawing.Color.FromArgb(&H8E, &H8E, &H8E)
          paramButton.ForeColor = System.Drawing.Color.White
          Exit Select
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer))
          paramButton.ForeColor = System.Drawing.Color.White
          paramButton.BackColor = System.Drawing.Color.FromArgb(&H8E, &H8E, &H8E)
          Exit Select
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer))
          paramButton.BackColor = System.Drawing.Color.FromArgb(&HE8, &HE8, &HE8)
          paramButton.ForeColor = System.Drawing.Color.Black
          Exit Select
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer))
          paramButton.BackColor = System.Drawing.Color.AliceBlue
          paramButton.ForeColor = System.Drawing.Color.Black
          Exit Select
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer))
          paramButton.BackColor = System.Drawing.Color.FromArgb(&HE8, &HE8, &HE8)
          paramButton.ForeColor = System.Drawing.Color.Black
          Exit Select

        Case Else
          paramButton.BackColor = System.Drawing.Color.AliceBlue
          paramButton.ForeColor = System.Drawing.Color.Black
      End Select
    Catch ex As Exception
      ' On failure it is the display's background, not the button's, that is set to white.
      Me.BackColor = Color.White
    End Try
  End Sub


  ''' <summary>
  ''' The BackColor set in the Black and Dark branches is overwritten with white after the Select,
  ''' so only their ForeColor lasts.
  ''' </summary>
  Private Sub InitColors()
    Try
      Select Case True
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer))
          Me.BackColor = System.Drawing.Color.AliceBlue
          Me.ForeColor = System.Drawing.Color.Black
          Exit Select
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer))
          Me.ForeColor = System.Drawing.Color.White
          Me.BackColor = System.Drawing.Color.FromArgb(&H8E, &H8E, &H8E)
          Exit Select
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer))

        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer))

        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer))

        Case Else

      End Select
      Me.BackColor = System.Drawing.Color.White
    Catch ex As Exception
      Me.BackColor = Color.White
    End Try
  End Sub

  Public Event ParamButtonClicked(ByVal pnameString As String)

  Private Sub OnParamButtonClicked(ByVal pnameString As String)
    RaiseEvent ParamButtonClicked(pnameString)
  End Sub

  Public Function GetExpectedHeight() As Integer
    If params IsNot Nothing Then
      ' rowCount is typed Object, so the arithmetic is late-bound; an odd count is rounded up, so
      ' 5 parameters become 6, which gives 3 rows and 84 pixels.
      Dim rowCount As Object = params.Length / 2
      If rowCount Mod 2 <> 0 Then
        rowCount = rowCount + 1
      End If
      Dim displayRows As Integer = rowCount / 2
      ' One parameter gives a single row of 28, the same as the single row forced on the table.
      If params.Length = 2 Then
        displayRows = 1
      End If
      Return displayRows * (28)
    Else
      Return 0
    End If
  End Function
End Class
