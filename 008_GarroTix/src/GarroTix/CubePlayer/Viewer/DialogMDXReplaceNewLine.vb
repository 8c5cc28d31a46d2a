' Collects a left and a right group of characters plus the text to insert between them, for use by
' the MDX query source form passed to the constructor. The caller sets T1, T2, TextToInsert and
' LastRB, calls InitDialog to load them into the controls, and then shows the form. OK copies both
' boxes into TextStart and TextEnd, picks TextToInsert from the checked option, sets DialogOk and
' hides the form. Cancel or Escape only clears DialogOk. LastRB records which option was last
' active, so the next InitDialog restores the same choice.
Option Explicit On

Imports C1.Win.C1Preview
Imports C1.Win.C1Ribbon

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogMDXReplaceNewLine
   Inherits C1.Win.C1Ribbon.C1RibbonForm

   Public TextStart As String = ""
   Public TextEnd As String = ""
   ''' <summary>
   ''' Defaults to CR+LF. InitDialog shows an empty free-entry box whenever this holds CR+LF or LF.
   ''' </summary>
   Private mvarTextToInsert As String = vbCrLf

   Private mvarT1 As String = ""
   Private mvarT2 As String = ""
   Private mvarFormMDXQuerySource As FormMDXQuerySource

   ''' <summary>
   ''' Stays False until OK is accepted. The caller reads it through DialogOk after the form hides.
   ''' </summary>
   Private mvarDialogOk As Boolean
   ''' <summary>
   ''' Holds the Name of the option button last made active, and InitDialog compares against it.
   ''' </summary>
   Public LastRB As String = ""
   Public Sub New(ByRef MyFormMDXQuerySource As FormMDXQuerySource)

      ' Dieser Aufruf ist für den Designer erforderlich.
      InitializeComponent()

      ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
      mvarFormMDXQuerySource = MyFormMDXQuerySource

      ' Lets OnMeKeyDown see Enter and Escape before the focused control does.
      Me.KeyPreview = True
      mvarDialogOk = False
      ' Any failure while loading captions or images from the main form's list is ignored, so the
      ' dialog is still built.
      Try
         cmdOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
         cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
         cmdOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
         cmdCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

      Catch ex As Exception

      End Try
      Me.BackColor = Color.White
      txtLineStart.BackColor = Color.LightYellow

      Label2.Text = My.Resources.CubePlayerLocalization.Z00098_INSERT_NEW_LINE ' "Insert New Line between left and right group of characters"

      Me.Text = My.Resources.CubePlayerLocalization.Z00098_INSERT_NEW '"Insert New Line"

      ' Runs before any option has been clicked. If no option is checked, it selects free entry
      ' and seeds LastRB.
      SetRadioButtons()

      RadioButtonFreeEntry.Text = My.Resources.CubePlayerLocalization.Z00136_INSERT_EMPTY
      RadioButtonVBCRLF.Text = My.Resources.CubePlayerLocalization.Z00136_INSERT_VBCRLF
      RadioButtonVBLF.Text = My.Resources.CubePlayerLocalization.Z00136_INSERT_VBLF

   End Sub

   Property TextToInsert() As String
      Get
         TextToInsert = mvarTextToInsert
      End Get
      Set(ByVal value As String)
         mvarTextToInsert = value
      End Set
   End Property

   Property T1() As String
      Get
         T1 = mvarT1
      End Get
      Set(ByVal value As String)
         mvarT1 = value
      End Set
   End Property

   Property T2() As String
      Get
         T2 = mvarT2
      End Get
      Set(ByVal value As String)
         mvarT2 = value
      End Set
   End Property

   Public ReadOnly Property FormMDXQuerySource() As FormMDXQuerySource
      Get
         FormMDXQuerySource = mvarFormMDXQuerySource
      End Get
   End Property

   Public ReadOnly Property DialogOk() As Boolean
      Get
         DialogOk = mvarDialogOk
      End Get
   End Property

   Public ReadOnly Property FormatString() As String
      Get
         FormatString = txtLineStart.Text
      End Get
   End Property

   Private Sub txtLine_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLineStart.TextChanged, txtLineEnd.TextChanged

      ' Both boxes need a non-whitespace character, so "  " keeps OK disabled. The insert text is
      ' not checked, which allows an empty free entry.
      cmdOk.Enabled = txtLineStart.Text.Trim.Length > 0 _
      AndAlso txtLineEnd.Text.Trim.Length > 0

   End Sub

   Private Sub OnButtonOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles cmdOk.Click

      ' Stored untrimmed, exactly as typed.
      TextEnd = txtLineEnd.Text
      TextStart = txtLineStart.Text

      ' If no option were checked, TextToInsert would keep its previous value. SetRadioButtons
      ' normally keeps one option checked.
      If RadioButtonFreeEntry.Checked Then
         TextToInsert = TextBoxTextToInsert.Text
      ElseIf RadioButtonVBCRLF.Checked Then
         TextToInsert = vbCrLf
      ElseIf RadioButtonVBLF.Checked Then
         TextToInsert = vbLf
      End If

      mvarDialogOk = True

      ' Hiding instead of closing keeps the instance and its fields readable by the caller after
      ' it returns.
      Me.Hide()

   End Sub

   Private Sub OnButtonCancelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles cmdCancel.Click

      mvarDialogOk = False

      Me.Hide()
   End Sub

   Private Sub OnMeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
      Select Case e.KeyCode
         Case Keys.Enter
            ' Enter follows the same rule as the OK button and does nothing while OK is disabled.
            If Not (cmdOk.Enabled) Then
               Exit Sub
            End If
            OnButtonOkClick(Nothing, EventArgs.Empty)

         Case Keys.Escape
            OnButtonCancelClick(Nothing, EventArgs.Empty)

         ' F1 and all other keys fall through with no action.
         Case Keys.F1
         Case Else
      End Select
   End Sub

   Private Sub RBEqual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      txtLineStart.BackColor = Color.LightYellow

      Dim mvarTest As Boolean = True

   End Sub

   Private Sub LabelLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

   End Sub

   Private Sub RadioButtonFreeEntry_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonFreeEntry.CheckedChanged
      SetRadioButtons()
   End Sub

   Private Sub RadioButtonVBCRLF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonVBCRLF.CheckedChanged
      SetRadioButtons()
   End Sub

   Private Sub RadioButtonVBLF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonVBLF.CheckedChanged
      SetRadioButtons()
   End Sub

   ''' <summary>
   ''' Priority goes to free entry, then CR+LF, then LF, and the winner unchecks the others.
   ''' Unchecking raises their CheckedChanged, which re-enters here. Only free entry enables the
   ''' custom text box.
   ''' </summary>
   Private Sub SetRadioButtons()

      If RadioButtonFreeEntry.Checked Then
         RadioButtonVBCRLF.Checked = False
         RadioButtonVBLF.Checked = False
         TextBoxTextToInsert.Enabled = True
         LastRB = RadioButtonFreeEntry.Name.ToString
      ElseIf RadioButtonVBCRLF.Checked Then
         RadioButtonFreeEntry.Checked = False
         RadioButtonVBLF.Checked = False
         TextBoxTextToInsert.Enabled = False
         LastRB = RadioButtonVBCRLF.Name.ToString
      ElseIf RadioButtonVBLF.Checked Then
         RadioButtonVBCRLF.Checked = False
         RadioButtonFreeEntry.Checked = False
         TextBoxTextToInsert.Enabled = False
         LastRB = RadioButtonVBLF.Name.ToString
      Else
         RadioButtonFreeEntry.Checked = True
         RadioButtonVBCRLF.Checked = False
         RadioButtonVBLF.Checked = False
         TextBoxTextToInsert.Enabled = True
         LastRB = RadioButtonFreeEntry.Name.ToString
      End If


   End Sub

   ''' <summary>
   ''' Call before showing the form. Any LastRB value that matches no button selects CR+LF.
   ''' </summary>
   Public Sub InitDialog()
      If LastRB = RadioButtonFreeEntry.Name.ToString Then
         RadioButtonFreeEntry.Checked = True
         RadioButtonVBCRLF.Checked = False
         RadioButtonVBLF.Checked = False
         TextBoxTextToInsert.Enabled = True
      Else
         If LastRB = RadioButtonVBCRLF.Name.ToString Then
            RadioButtonVBCRLF.Checked = True
            RadioButtonFreeEntry.Checked = False
            RadioButtonVBLF.Checked = False
            TextBoxTextToInsert.Enabled = False
         Else
            If LastRB = RadioButtonVBLF.Name.ToString Then
               RadioButtonVBLF.Checked = True
               RadioButtonVBCRLF.Checked = False
               RadioButtonFreeEntry.Checked = False
               TextBoxTextToInsert.Enabled = False
            Else
               RadioButtonVBLF.Checked = False
               RadioButtonVBCRLF.Checked = True
               RadioButtonFreeEntry.Checked = False
               TextBoxTextToInsert.Enabled = False
            End If
         End If
      End If

      ' For example, a TextToInsert of LF leaves the box blank, while ";" shows ";" for editing.
      If TextToInsert = vbCrLf Or TextToInsert = vbLf Then
         TextBoxTextToInsert.Text = ""
      Else
         TextBoxTextToInsert.Text = TextToInsert
      End If
      ' Filling both boxes raises TextChanged, so a non-blank T1 and T2 enable OK at once.
      txtLineStart.Text = T1
      txtLineEnd.Text = T2

   End Sub
End Class
End Namespace
