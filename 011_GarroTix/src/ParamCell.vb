' Shows one parameter as a name button next to a value editor. Setting ParamValue chooses the
' editor: a single value goes into a text box, and a CRLF-separated list fills a combo box.
' TextWidth measures the name so that a parent can size the name column through SetTextWidth. A
' click on the button raises ParamButtonClicked with the button's text.
Imports GarroTix.Common.Tooltips
Public Class ParamCell

  ''' <summary>
  ''' Both fields keep the strings exactly as they were set, so pValue still holds any trailing CRLF
  ''' that the editor setup strips.
  ''' </summary>
  Dim pName As String = "", pValue As String = ""

  Public Event ParamButtonClicked(ByVal pnameString As String)

  Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Property ParamName() As String
    Set(ByVal value As String)
      pName = value
      ' The button text must match pName because the click handler reads the name back from the
      ' button, not from the field.
      ButtonParamName.Text = value
    End Set
    Get
      Return pName
    End Get
  End Property

  Private Sub InitColors()
    Try
      ' Select Case True runs the first Case whose exact renderer type matches, and Is compares
      ' exact types, so subclasses fall to Case Else; every branch except Dark gives grey with
      ' white text.
      Select Case True
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer))
          ButtonParamName.BackColor = System.Drawing.Color.FromArgb(&H8E, &H8E, &H8E)
          ButtonParamName.ForeColor = System.Drawing.Color.White
          Exit Select
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer))
          ButtonParamName.BackColor = System.Drawing.Color.Black
          ButtonParamName.ForeColor = System.Drawing.Color.Green
          Exit Select
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer))
          ButtonParamName.BackColor = System.Drawing.Color.FromArgb(&H8E, &H8E, &H8E)
          ButtonParamName.ForeColor = System.Drawing.Color.White
          Exit Select
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer))
          ButtonParamName.BackColor = System.Drawing.Color.FromArgb(&H8E, &H8E, &H8E)
          ButtonParamName.ForeColor = System.Drawing.Color.White
          Exit Select
        Case (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer))
          ButtonParamName.BackColor = System.Drawing.Color.FromArgb(&H8E, &H8E, &H8E)
          ButtonParamName.ForeColor = System.Drawing.Color.White
          Exit Select

        Case Else
          ButtonParamName.BackColor = System.Drawing.Color.FromArgb(&H8E, &H8E, &H8E)
          ButtonParamName.ForeColor = System.Drawing.Color.White
      End Select
    Catch ex As Exception
      ' On failure only the cell's own background is reset, and the button keeps whatever colors
      ' it had.
      Me.BackColor = Color.White
    End Try
  End Sub

  Public Property ParamValue() As String
    Set(ByVal value As String)
      pValue = value
      ' A Nothing value is stored, but the editors keep their previous contents.
      If value IsNot Nothing Then
        ComboBoxParamValue.Items.Clear()
        'find Val if values separated with \r\n, in os add combobox else textbox
        If value.EndsWith(vbCrLf) Then
          value = value.Substring(0, value.Length - 2)
        End If
        If value.Contains(vbCrLf) Then
          TextBoxParamValue.Visible = False
          ComboBoxParamValue.Visible = True
          Dim Strs() As String = value.Split(vbCrLf)
          Dim ss As String
          For Each ss In Strs
            ' Trim removes surrounding whitespace from each piece, including any leftover
            ' line-break characters.
            ComboBoxParamValue.Items.Add(ss.Trim)
          Next
          ' At least two items exist here because the value contained a CRLF, so index 0 is valid.
          ComboBoxParamValue.SelectedIndex = 0
        Else
          ' The combo items were already cleared above, so no stale list remains behind the text
          ' box.
          TextBoxParamValue.Text = value
          ComboBoxParamValue.Visible = False
          TextBoxParamValue.Visible = True
        End If

      End If
    End Set
    Get
      Return pValue
    End Get
  End Property


  Public ReadOnly Property TextWidth() As Integer
    Get
      Dim textFont As Font = ButtonParamName.Font
      ' A 1x1 bitmap only supplies a Graphics object for measuring; nothing is drawn on it.
      Dim image As Bitmap = New Bitmap(1, 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
      Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(image)
      Dim measSize As SizeF = g.MeasureString(pName, textFont)
      g.Dispose()
      image.Dispose()
      ' Names narrower than 30 get a fixed 50; others get 20 of padding, so a measured 42.3
      ' returns 62 after conversion to Integer.
      If measSize.Width >= 30 Then
        Return measSize.Width + 20
      Else
        Return 50
      End If
    End Get
  End Property

  Public Sub SetTextWidth(ByVal width As Integer)
    ' This adds 10 more to the width passed in, so a name measured at 42.3 ends up with a column
    ' width of 72 when TextWidth is passed.
    TableLayoutPanel1.ColumnStyles(0).Width = width + 10
  End Sub

  Private Sub ButtonParamName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonParamName.Click
    ' The name comes from the clicked button's text, which the ParamName setter keeps equal to
    ' pName.
    Dim pnameString As String = CType(sender, Button).Text
    RaiseEvent ParamButtonClicked(pnameString)
  End Sub
End Class
