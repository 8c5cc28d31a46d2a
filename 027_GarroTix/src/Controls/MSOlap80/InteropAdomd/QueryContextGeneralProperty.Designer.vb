Namespace Controls.MSOlap80.InteropAdomd

Partial Class QueryContextGeneralProperty
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer
    Public WithEvents chkDistinctMembers As System.Windows.Forms.CheckBox
    Public WithEvents chkDiscardColumns As System.Windows.Forms.CheckBox
    Public WithEvents chkDiscardRows As System.Windows.Forms.CheckBox
    Public WithEvents ChkFunctionsInColumns As System.Windows.Forms.CheckBox
    Public WithEvents ChkFunctionsInRows As System.Windows.Forms.CheckBox
    Public WithEvents GroupBoxGeneral As System.Windows.Forms.GroupBox
    Public WithEvents GroupBoxGraph As System.Windows.Forms.GroupBox
    Public WithEvents GroupBoxExecution As System.Windows.Forms.GroupBox
    Public WithEvents GroupBoxMeasure As System.Windows.Forms.GroupBox
    Public WithEvents chkShowCurrentColumnMemberGraph As System.Windows.Forms.CheckBox
    Public WithEvents chkShowCurrentRowMemberGraph As System.Windows.Forms.CheckBox
    Public WithEvents chkShow2DGraph As System.Windows.Forms.CheckBox
    Public WithEvents RBMeasureInRows As System.Windows.Forms.RadioButton
    Public WithEvents RBMeasureInColumns As System.Windows.Forms.RadioButton
    Public WithEvents chkExecuteAutomatically As System.Windows.Forms.CheckBox
    Public WithEvents LabelExecute As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GroupBoxGeneral = New System.Windows.Forms.GroupBox
        Me.ChkFunctionsInColumns = New System.Windows.Forms.CheckBox
        Me.ChkFunctionsInRows = New System.Windows.Forms.CheckBox
        Me.chkDistinctMembers = New System.Windows.Forms.CheckBox
        Me.chkDiscardColumns = New System.Windows.Forms.CheckBox
        Me.chkDiscardRows = New System.Windows.Forms.CheckBox
        Me.GroupBoxGraph = New System.Windows.Forms.GroupBox
        Me.chkShowCurrentColumnMemberGraph = New System.Windows.Forms.CheckBox
        Me.chkShowCurrentRowMemberGraph = New System.Windows.Forms.CheckBox
        Me.chkShow2DGraph = New System.Windows.Forms.CheckBox
        Me.GroupBoxExecution = New System.Windows.Forms.GroupBox
        Me.LabelExecute = New System.Windows.Forms.Label
        Me.chkExecuteAutomatically = New System.Windows.Forms.CheckBox
        Me.GroupBoxMeasure = New System.Windows.Forms.GroupBox
        Me.RBMeasureInRows = New System.Windows.Forms.RadioButton
        Me.RBMeasureInColumns = New System.Windows.Forms.RadioButton
        Me.GroupBoxGeneral.SuspendLayout()
        Me.GroupBoxGraph.SuspendLayout()
        Me.GroupBoxExecution.SuspendLayout()
        Me.GroupBoxMeasure.SuspendLayout()
        Me.SuspendLayout()
        'GroupBoxGeneral
        Me.GroupBoxGeneral.Controls.Add(Me.ChkFunctionsInColumns)
        Me.GroupBoxGeneral.Controls.Add(Me.ChkFunctionsInRows)
        Me.GroupBoxGeneral.Controls.Add(Me.chkDistinctMembers)
        Me.GroupBoxGeneral.Controls.Add(Me.chkDiscardColumns)
        Me.GroupBoxGeneral.Controls.Add(Me.chkDiscardRows)
        Me.GroupBoxGeneral.Location = New System.Drawing.Point(8, 8)
        Me.GroupBoxGeneral.Name = "GroupBoxGeneral"
        Me.GroupBoxGeneral.Size = New System.Drawing.Size(216, 96)
        Me.GroupBoxGeneral.TabIndex = 0
        Me.GroupBoxGeneral.TabStop = False
        Me.GroupBoxGeneral.Text = "General"
        'ChkFunctionsInColumns
        Me.ChkFunctionsInColumns.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChkFunctionsInColumns.Enabled = False
        Me.ChkFunctionsInColumns.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ChkFunctionsInColumns.Location = New System.Drawing.Point(8, 120)
        Me.ChkFunctionsInColumns.Name = "ChkFunctionsInColumns"
        Me.ChkFunctionsInColumns.Size = New System.Drawing.Size(200, 16)
        Me.ChkFunctionsInColumns.TabIndex = 29
        Me.ChkFunctionsInColumns.Text = "Use set oriented functions in columns"
        Me.ChkFunctionsInColumns.Visible = False
        'ChkFunctionsInRows
        Me.ChkFunctionsInRows.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChkFunctionsInRows.Enabled = False
        Me.ChkFunctionsInRows.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ChkFunctionsInRows.Location = New System.Drawing.Point(8, 101)
        Me.ChkFunctionsInRows.Name = "ChkFunctionsInRows"
        Me.ChkFunctionsInRows.Size = New System.Drawing.Size(200, 16)
        Me.ChkFunctionsInRows.TabIndex = 28
        Me.ChkFunctionsInRows.Text = "Use set oriented functions in rows"
        Me.ChkFunctionsInRows.Visible = False
        'chkDistinctMembers
        Me.chkDistinctMembers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDistinctMembers.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDistinctMembers.Location = New System.Drawing.Point(8, 70)
        Me.chkDistinctMembers.Name = "chkDistinctMembers"
        Me.chkDistinctMembers.Size = New System.Drawing.Size(200, 18)
        Me.chkDistinctMembers.TabIndex = 27
        Me.chkDistinctMembers.Text = "Allow only distinct members"
        'chkDiscardColumns
        Me.chkDiscardColumns.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDiscardColumns.Checked = True
        Me.chkDiscardColumns.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDiscardColumns.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDiscardColumns.Location = New System.Drawing.Point(8, 51)
        Me.chkDiscardColumns.Name = "chkDiscardColumns"
        Me.chkDiscardColumns.Size = New System.Drawing.Size(200, 16)
        Me.chkDiscardColumns.TabIndex = 26
        Me.chkDiscardColumns.Text = "Discard empty columns"
        'chkDiscardRows
        Me.chkDiscardRows.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDiscardRows.Checked = True
        Me.chkDiscardRows.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDiscardRows.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDiscardRows.Location = New System.Drawing.Point(8, 32)
        Me.chkDiscardRows.Name = "chkDiscardRows"
        Me.chkDiscardRows.Size = New System.Drawing.Size(200, 16)
        Me.chkDiscardRows.TabIndex = 25
        Me.chkDiscardRows.Text = "Discard empty rows"
        'GroupBoxGraph
        Me.GroupBoxGraph.Controls.Add(Me.chkShowCurrentColumnMemberGraph)
        Me.GroupBoxGraph.Controls.Add(Me.chkShowCurrentRowMemberGraph)
        Me.GroupBoxGraph.Controls.Add(Me.chkShow2DGraph)
        Me.GroupBoxGraph.Location = New System.Drawing.Point(232, 8)
        Me.GroupBoxGraph.Name = "GroupBoxGraph"
        Me.GroupBoxGraph.Size = New System.Drawing.Size(240, 80)
        Me.GroupBoxGraph.TabIndex = 28
        Me.GroupBoxGraph.TabStop = False
        Me.GroupBoxGraph.Text = "Graph"
        'chkShowCurrentColumnMemberGraph
        Me.chkShowCurrentColumnMemberGraph.Enabled = False
        Me.chkShowCurrentColumnMemberGraph.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkShowCurrentColumnMemberGraph.Location = New System.Drawing.Point(10, 58)
        Me.chkShowCurrentColumnMemberGraph.Name = "chkShowCurrentColumnMemberGraph"
        Me.chkShowCurrentColumnMemberGraph.Size = New System.Drawing.Size(222, 16)
        Me.chkShowCurrentColumnMemberGraph.TabIndex = 29
        Me.chkShowCurrentColumnMemberGraph.Text = "Show Current Column Member Graph"
        Me.chkShowCurrentColumnMemberGraph.Visible = False
        'chkShowCurrentRowMemberGraph
        Me.chkShowCurrentRowMemberGraph.Enabled = False
        Me.chkShowCurrentRowMemberGraph.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkShowCurrentRowMemberGraph.Location = New System.Drawing.Point(10, 40)
        Me.chkShowCurrentRowMemberGraph.Name = "chkShowCurrentRowMemberGraph"
        Me.chkShowCurrentRowMemberGraph.Size = New System.Drawing.Size(222, 16)
        Me.chkShowCurrentRowMemberGraph.TabIndex = 28
        Me.chkShowCurrentRowMemberGraph.Text = "Show Current Row Member Graph"
        Me.chkShowCurrentRowMemberGraph.Visible = False
        'chkShow2DGraph
        Me.chkShow2DGraph.Enabled = False
        Me.chkShow2DGraph.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkShow2DGraph.Location = New System.Drawing.Point(10, 23)
        Me.chkShow2DGraph.Name = "chkShow2DGraph"
        Me.chkShow2DGraph.Size = New System.Drawing.Size(222, 16)
        Me.chkShow2DGraph.TabIndex = 27
        Me.chkShow2DGraph.Text = "Show 2D Graph (Primary Measure)"
        'GroupBoxExecution
        Me.GroupBoxExecution.Controls.Add(Me.LabelExecute)
        Me.GroupBoxExecution.Controls.Add(Me.chkExecuteAutomatically)
        Me.GroupBoxExecution.Location = New System.Drawing.Point(480, 58)
        Me.GroupBoxExecution.Name = "GroupBoxExecution"
        Me.GroupBoxExecution.Size = New System.Drawing.Size(184, 78)
        Me.GroupBoxExecution.TabIndex = 30
        Me.GroupBoxExecution.TabStop = False
        Me.GroupBoxExecution.Text = "Execution Mode"
        'LabelExecute
        Me.LabelExecute.AutoSize = True
        Me.LabelExecute.BackColor = System.Drawing.Color.Transparent
        Me.LabelExecute.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelExecute.Enabled = False
        Me.LabelExecute.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelExecute.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelExecute.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelExecute.Location = New System.Drawing.Point(104, 48)
        Me.LabelExecute.Name = "LabelExecute"
        Me.LabelExecute.Size = New System.Drawing.Size(63, 17)
        Me.LabelExecute.TabIndex = 46
        Me.LabelExecute.Text = "  Execute  "
        Me.LabelExecute.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'chkExecuteAutomatically
        Me.chkExecuteAutomatically.Checked = True
        Me.chkExecuteAutomatically.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkExecuteAutomatically.Location = New System.Drawing.Point(8, 24)
        Me.chkExecuteAutomatically.Name = "chkExecuteAutomatically"
        Me.chkExecuteAutomatically.Size = New System.Drawing.Size(168, 16)
        Me.chkExecuteAutomatically.TabIndex = 0
        Me.chkExecuteAutomatically.Text = "Execute Automatically"
        'GroupBoxMeasure
        Me.GroupBoxMeasure.Controls.Add(Me.RBMeasureInRows)
        Me.GroupBoxMeasure.Controls.Add(Me.RBMeasureInColumns)
        Me.GroupBoxMeasure.Location = New System.Drawing.Point(480, 9)
        Me.GroupBoxMeasure.Name = "GroupBoxMeasure"
        Me.GroupBoxMeasure.Size = New System.Drawing.Size(184, 48)
        Me.GroupBoxMeasure.TabIndex = 29
        Me.GroupBoxMeasure.TabStop = False
        Me.GroupBoxMeasure.Text = "Measure Location"
        'RBMeasureInRows
        Me.RBMeasureInRows.Location = New System.Drawing.Point(96, 24)
        Me.RBMeasureInRows.Name = "RBMeasureInRows"
        Me.RBMeasureInRows.Size = New System.Drawing.Size(80, 16)
        Me.RBMeasureInRows.TabIndex = 1
        Me.RBMeasureInRows.Text = "Rows"
        'RBMeasureInColumns
        Me.RBMeasureInColumns.Checked = True
        Me.RBMeasureInColumns.Location = New System.Drawing.Point(8, 24)
        Me.RBMeasureInColumns.Name = "RBMeasureInColumns"
        Me.RBMeasureInColumns.Size = New System.Drawing.Size(80, 16)
        Me.RBMeasureInColumns.TabIndex = 0
        Me.RBMeasureInColumns.TabStop = True
        Me.RBMeasureInColumns.Text = "Columns"
        'QueryContextGeneralProperty
        Me.Controls.Add(Me.GroupBoxExecution)
        Me.Controls.Add(Me.GroupBoxMeasure)
        Me.Controls.Add(Me.GroupBoxGraph)
        Me.Controls.Add(Me.GroupBoxGeneral)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "QueryContextGeneralProperty"
        Me.Size = New System.Drawing.Size(680, 160)
        Me.GroupBoxGeneral.ResumeLayout(False)
        Me.GroupBoxGraph.ResumeLayout(False)
        Me.GroupBoxExecution.ResumeLayout(False)
        Me.GroupBoxMeasure.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class

End Namespace
