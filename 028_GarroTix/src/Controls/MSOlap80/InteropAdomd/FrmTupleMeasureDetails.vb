' Shows a fixed-size dialog, laid out entirely in code, where the user edits the name, format
' string and solve order of a tuple measure and sees the hierarchies it combines. The constructor
' builds a two-column label/field table above a right-aligned button strip and routes both buttons
' through Finish, which records the outcome before hiding. The public properties read and write
' the child controls directly, so a caller sets them before showing the form and reads them, with
' DialogOk, once it hides. SetButtonIcons only finds its images if the caller has filled
' ImageList16 first.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Details of a measure tuple the designer builds when a hierarchy is dropped on a measure:
    ''' the new measure's name, format string and solve order (Index), over the list of the
    ''' hierarchies the tuple combines (InputHierarchyUN, unique names joined by "|||||"). Like
    ''' FormSelectLag it hides on OK or Cancel, so the values stay readable.
    ''' </summary>
    Public Class FrmTupleMeasureDetails
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Both lists start empty; the owner has to fill ImageList16 before SetButtonIcons reads
        ''' entries from it by fixed index.
        ''' </summary>
        Public WithEvents ImageList16 As New ImageList
        Public WithEvents ImageList16Olap As New ImageList
        Public ReadOnly txtMeasureName As New TextBox With {.Dock = DockStyle.Fill}
        Public ReadOnly cboFormatString As New ComboBox With {.Dock = DockStyle.Fill}
        ''' <summary>
        ''' The range covers the whole Integer range, so any value the SolveOrder setter receives is
        ''' accepted and the CInt in the getter cannot overflow.
        ''' </summary>
        Private ReadOnly nudSolveOrder As New NumericUpDown With {.Dock = DockStyle.Fill, .Minimum = Integer.MinValue, .Maximum = Integer.MaxValue}
        ''' <summary>
        ''' One row per hierarchy unique name; InputHierarchyUN joins and splits these rows.
        ''' </summary>
        Private ReadOnly lstHierarchies As New ListBox With {.Dock = DockStyle.Fill}
        Private ReadOnly cmdOk As New Button
        Private ReadOnly cmdCancel As New Button
        ''' <summary>
        ''' Starts False and is written only by Finish.
        ''' </summary>
        Private mvarDialogOk As Boolean

        Public Sub New()
            MyBase.New()
            ' These are only presets: the combo keeps its default editable style, so FormatString
            ' returns whatever text the user typed.
            cboFormatString.Items.AddRange(New Object() {"Standard", "Currency", "Percent", "#,##0", "#,##0.00"})
            ' Controls are added in label/field pairs, and with two columns each pair fills one
            ' row, so changing the order of the Add calls misaligns labels and fields.
            Dim MyFields As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8)}
            MyFields.Controls.Add(New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.Z0042_MEASURE_TUPLE})
            MyFields.Controls.Add(txtMeasureName)
            MyFields.Controls.Add(New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.Z0042_FORMAT_STRING})
            MyFields.Controls.Add(cboFormatString)
            MyFields.Controls.Add(New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.Z0042_SOLVE_ORDER})
            MyFields.Controls.Add(nudSolveOrder)
            MyFields.Controls.Add(New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.Z0067_REORDER_TUPLE_HIERARCHIES})
            MyFields.Controls.Add(lstHierarchies)
            ' Right-to-left flow puts the first control added, Cancel, at the right edge, with OK
            ' to its left.
            Dim MyButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            MyButtons.Controls.AddRange(New Control() {cmdCancel, cmdOk})
            ' The fill panel is added before the bottom strip, so the strip is docked first and
            ' the fields take only the space left above it.
            Controls.Add(MyFields)
            Controls.Add(MyButtons)
            Text = My.Resources.CubePlayerLocalization.Z0042_MEASURE_TUPLE
            cmdOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(420, 260)
            ' Enter and Escape raise the same Click events, so keyboard use also ends in Finish.
            AcceptButton = cmdOk
            CancelButton = cmdCancel
            ' Each lambda ignores sender and event args and maps its button to one fixed result.
            AddHandler cmdOk.Click, Sub() Finish(True)
            AddHandler cmdCancel.Click, Sub() Finish(False)
        End Sub

        ''' <summary>
        ''' Opens with the given measure name and format string filled in.
        ''' </summary>
        Public Sub New(ByVal MyMeasureName As String, ByVal MyFormatString As String)
            ' Chains to the parameterless constructor so the controls exist before the properties
            ' write into them.
            Me.New()
            MeasureName = MyMeasureName
            FormatString = MyFormatString
        End Sub

        ''' <summary>
        ''' The result is stored before Hide, which ends a modal ShowDialog, so the caller's code
        ''' after ShowDialog already sees the right DialogOk.
        ''' </summary>
        Private Sub Finish(ByVal MyOk As Boolean)
            mvarDialogOk = MyOk
            Hide()
        End Sub

        Public Sub SetButtonIcons()
            Try
                ' If ImageList16 holds fewer images than these indexes, the exception is
                ' swallowed, the buttons keep text only and the Icon line below is skipped as
                ' well.
                cmdOk.Image = ImageList16.Images(168)
                cmdCancel.Image = ImageList16.Images(169)
                Icon = CubePlayerIcon.GetCubePlayerIcon32
            Catch ex As Exception
            End Try
        End Sub

        Public ReadOnly Property DialogOk() As Boolean
            Get
                Return mvarDialogOk
            End Get
        End Property

        ''' <summary>
        ''' The getter joins every row's text with "|||||". The setter treats Nothing as empty,
        ''' splits on the same separator and drops empty pieces: "A|||||B|||||" gives rows A and B
        ''' and reads back as "A|||||B".
        ''' </summary>
        Public Property InputHierarchyUN() As String
            Get
                Return String.Join("|||||", lstHierarchies.Items.Cast(Of Object).Select(Function(MyItem) MyItem.ToString).ToArray)
            End Get
            Set(ByVal value As String)
                lstHierarchies.Items.Clear()
                lstHierarchies.Items.AddRange(Split(If(value, ""), "|||||").Where(Function(MyName) MyName <> "").ToArray)
            End Set
        End Property

        Public Property MeasureName() As String
            Get
                Return txtMeasureName.Text
            End Get
            Set(ByVal value As String)
                txtMeasureName.Text = value
            End Set
        End Property

        Public Property FormatString() As String
            Get
                Return cboFormatString.Text
            End Get
            Set(ByVal value As String)
                cboFormatString.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Value is a Decimal; the range set on the control matches Integer, so both conversions
        ''' keep the number unchanged.
        ''' </summary>
        Public Property SolveOrder() As Integer
            Get
                Return CInt(nudSolveOrder.Value)
            End Get
            Set(ByVal value As Integer)
                nudSolveOrder.Value = value
            End Set
        End Property

        ''' <summary>The solve order the new measure gets.</summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return SolveOrder
            End Get
        End Property

    End Class
End Namespace
