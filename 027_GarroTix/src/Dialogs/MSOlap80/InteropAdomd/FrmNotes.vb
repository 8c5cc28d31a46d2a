' Shows a rich-text notes dialog that can either edit notes or only display them. The caller
' passes the RTF in through MeasureFormat and reads it back from the same property after the
' dialog returns OK. The constructor sets the mode from the title argument. InitColors then styles
' the form to match the renderer that the application's ToolStripManager currently uses. The OK
' handler copies the edited RTF back into MeasureFormat before it closes the form.
Imports GarroTix.Forms.FormBase

Namespace Dialogs.MSOlap80.InteropAdomd
    Partial Public Class FrmNotes
        Inherits DialogPopupBaseNoTab

        ''' <summary>
        ''' 20/12/2011
        ''' </summary>
        Public Sub New(ByVal title As String, ByVal caption As String, ByVal Qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
            MyBase.New()
            ' InitializeComponent has to run before the lines below, because it creates the
            ' buttons, panels and text box that those lines configure.
            Me.InitializeComponent()
            Me.Text = My.Resources.CubePlayerLocalization.Z0048_NOTES_EDIT
            Me.ButtonOk.Enabled = True
            Me.ButtonOk.Text = "OK"
            Me.PanelTop.PanelText = "Notes"
            Me.PanelTop.Visible = False
            Me.RichTextBox1.ReadOnly = False
            ' The title is used only as the sentinel "NOBUTTONS". That value switches the dialog
            ' to view-only: both buttons are hidden and disabled, the text box is read-only, and
            ' the caption changes. Any other title leaves the dialog editable with OK and Cancel.
            If title = "NOBUTTONS" Then
                Me.ButtonOk.Visible = False
                Me.ButtonOk.Enabled = False
                Me.ButtonCancel.Visible = False
                Me.ButtonCancel.Enabled = False
                Me.RichTextBox1.ReadOnly = True
                Me.Text = My.Resources.CubePlayerLocalization.Z0048_NOTES
            End If
            Me.SplitContainer1.IsSplitterFixed = True
            Me.AutoSize = True
            ''
            Me.RichTextBox1.Visible = True
            ''
            InitColors()
        End Sub



#Region "Properties"
        Private QMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        Private mvarMeasureFormat As String = ""
        ''' <summary>
        ''' Holds the notes as an RTF string. A caller loads notes by assigning this property after
        ''' construction and reads the result after OK.
        ''' </summary>
        Public Property MeasureFormat As String
            Get
                Return mvarMeasureFormat
            End Get

            Set(ByVal value As String)
                mvarMeasureFormat = value
                ' Setting the property also loads the text into the editor, so the value and the
                ' visible content stay in step.
                Me.RichTextBox1.Rtf = value
            End Set
        End Property
        ''' <summary>
        ''' 20/12/2011
        ''' </summary>
        Sub InitColors()
            Try


                Dim mainRenderer As System.Type = System.Windows.Forms.ToolStripManager.Renderer.GetType()
                Dim isOffice2007Renderer As Boolean = True
                '//.....................................................
                ' Μαυρο
                '//.....................................................
                If (isOffice2007Renderer = (mainRenderer Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer))) Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                ElseIf (isOffice2007Renderer = (mainRenderer Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer))) Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                    Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                    Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)

                    '//.....................................................
                    'Μπλε
                    '//.....................................................
                ElseIf (isOffice2007Renderer = (mainRenderer Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer))) Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)


                    Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)

                ElseIf (isOffice2007Renderer = (mainRenderer Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer))) Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Windows7
                    ' Άσπρο
                    Me.BackColor = System.Drawing.Color.White
                ElseIf (isOffice2007Renderer = (mainRenderer Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer))) Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue

                Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Windows7
                End If
                ' Every path through the branches ends here with a white form background. The
                ' Catch gives the same result if reading the renderer throws.
                Me.BackColor = System.Drawing.Color.White
            Catch ex As Exception
                Me.BackColor = System.Drawing.Color.White
            End Try
        End Sub

#End Region

        Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
            ' An editor with no visible text stores an empty string instead of the RTF markup of
            ' an empty document. A caller can therefore test for empty notes directly.
            If Me.RichTextBox1.Text <> "" Then
                MeasureFormat = Me.RichTextBox1.Rtf
            Else
                MeasureFormat = ""
            End If
            ' Setting DialogResult to OK before closing lets ShowDialog return OK, which tells the
            ' caller that MeasureFormat holds the accepted text.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        End Sub
        ''' <summary>
        ''' 20/12/2011
        ''' </summary>
        Public Sub SetButtonIcons()
            Try
            Catch ex As Exception

            End Try
        End Sub
        Public ReadOnly Property FirstSelected As Boolean
            Get
                Return varFirstSelected
            End Get
        End Property
        Dim varFirstSelected As Boolean = False

#Region "Key press functions"
        Private Sub _KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
            Dim ResultIndex As Integer = 0
        End Sub
        Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown

        End Sub

#End Region

        Dim textBox As String = ""

        Private Sub RichTextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RichTextBox1.TextChanged
            ' Runs on every edit: it refreshes the control, turns word wrap back on, and forces
            ' both scroll bars to show even when the text fits.
            Me.RichTextBox1.Refresh()
            Me.RichTextBox1.WordWrap = True
            Me.RichTextBox1.Update()

            Me.RichTextBox1.ScrollBars = Windows.Forms.RichTextBoxScrollBars.ForcedBoth
        End Sub

        Private Sub FrmNotes_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        End Sub

        Private Sub FrmNotes_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
            Dim strTab As String = ""
        End Sub
    End Class


End Namespace
