' A Windows Forms settings panel whose check boxes and radio pair set query options: discarding
' empty rows and columns, distinct members, set-oriented functions per axis, where measures go,
' the 2D graph and automatic execution. Each control's change handler maps the new state to a
' PropertyEnum value and passes it to OnPropertyChanged, which raises the single PropertyChanged
' event. The event says only which setting changed, so listeners read the new value back through
' the read-only Is properties. Handlers stay silent until the constructor has run
' InitializeComponent. Checking automatic execution disables the Execute label, which blocks
' manual execute requests.
Namespace Controls.MSOlap80.InteropAdomd

Public Class QueryContextGeneralProperty

#Region " Private Member  "

    ''' <summary>
    ''' MySender and MyData are ByRef, so a handler that assigns MyData writes the new value back
    ''' into OnPropertyChanged's MyData parameter.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByRef MySender As QueryContextGeneralProperty, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)

    Public Event PropertyChanged As PropertyChangeHandler

    ''' <summary>
    ''' Starts False, so any change events raised while InitializeComponent sets up the controls are
    ''' ignored by every handler guard below.
    ''' </summary>
    Private mvarFirstPass As Boolean = False

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mvarFirstPass = True

    End Sub

    ''' <summary>
    ''' Both radio buttons route here, and a switch makes both raise CheckedChanged. Each call
    ''' reports whichever button is checked at that moment rather than using sender, so a listener
    ''' may be notified more than once for one switch.
    ''' </summary>
    Protected Overridable Sub OnRadioButtonCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBMeasureInColumns.CheckedChanged, RBMeasureInRows.CheckedChanged
        If Not mvarFirstPass Then
        ElseIf RBMeasureInColumns.Checked Then
            OnPropertyChanged(PropertyEnum.MeasureLocationColumn, Nothing)
        ElseIf RBMeasureInRows.Checked Then
            OnPropertyChanged(PropertyEnum.MeasureLocationRow, Nothing)
        Else
        End If
    End Sub

    ''' <summary>
    ''' Checked and Unchecked raise the same value with no data, so the listener must read
    ''' IsDistinctMembers for the new state. An Indeterminate state matches no Case and raises
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub OnChkDistinctMembersCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDistinctMembers.CheckStateChanged
        If Not mvarFirstPass Then
            Exit Sub
        End If
        Select Case chkDistinctMembers.CheckState
            Case CheckState.Checked
                OnPropertyChanged(PropertyEnum.AllowDistinctMembers, Nothing)
            Case CheckState.Unchecked
                OnPropertyChanged(PropertyEnum.AllowDistinctMembers, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Same pattern: both states report DiscardEmptyColumns, and listeners read
    ''' IsDiscardEmptyColumn for the actual value.
    ''' </summary>
    Protected Overridable Sub OnChkDiscardColumnsCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDiscardColumns.CheckStateChanged
        If Not mvarFirstPass Then
            Exit Sub
        End If
        Select Case chkDiscardColumns.CheckState
            Case CheckState.Checked
                OnPropertyChanged(PropertyEnum.DiscardEmptyColumns, Nothing)
            Case CheckState.Unchecked
                OnPropertyChanged(PropertyEnum.DiscardEmptyColumns, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Both states report DiscardEmptyRows, and listeners read IsDiscardEmptyRows for the actual
    ''' value.
    ''' </summary>
    Protected Overridable Sub OnChkDiscardRowsCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDiscardRows.CheckStateChanged
        If Not mvarFirstPass Then
            Exit Sub
        End If
        Select Case chkDiscardRows.CheckState
            Case CheckState.Checked
                OnPropertyChanged(PropertyEnum.DiscardEmptyRows, Nothing)
            Case CheckState.Unchecked
                OnPropertyChanged(PropertyEnum.DiscardEmptyRows, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Both states report SetOrientedFunctionsInRows, and the new value comes from
    ''' IsSetOrientedFunctionsInRows.
    ''' </summary>
    Protected Overridable Sub OnChkFunctionRowsCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkFunctionsInRows.CheckStateChanged
        If Not mvarFirstPass Then
            Exit Sub
        End If
        Select Case ChkFunctionsInRows.CheckState
            Case CheckState.Checked
                OnPropertyChanged(PropertyEnum.SetOrientedFunctionsInRows, Nothing)
            Case CheckState.Unchecked
                OnPropertyChanged(PropertyEnum.SetOrientedFunctionsInRows, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Both states report SetOrientedFunctionsInColumns, and the new value comes from
    ''' IsSetOrientedFunctionsInColumns.
    ''' </summary>
    Protected Overridable Sub OnChkFunctionColumnsCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkFunctionsInColumns.CheckStateChanged
        If Not mvarFirstPass Then
            Exit Sub
        End If
        Select Case ChkFunctionsInColumns.CheckState
            Case CheckState.Checked
                OnPropertyChanged(PropertyEnum.SetOrientedFunctionsInColumns, Nothing)
            Case CheckState.Unchecked
                OnPropertyChanged(PropertyEnum.SetOrientedFunctionsInColumns, Nothing)
        End Select
    End Sub

    Protected Overridable Sub OnChkExecuteAutomaticallyCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExecuteAutomatically.CheckStateChanged
        If Not mvarFirstPass Then
            Exit Sub
        End If
        ' The label is updated before the event is raised, so a listener that reacts to Execute
        ' already sees the matching label state.
        Select Case chkExecuteAutomatically.CheckState
            Case CheckState.Checked
                ' With automatic execution on, the label is disabled, and OnLabelExecute then
                ' ignores clicks.
                LabelExecute.Enabled = False
                OnPropertyChanged(PropertyEnum.Execute, Nothing)
            Case CheckState.Unchecked
                LabelExecute.Enabled = True
                OnPropertyChanged(PropertyEnum.Execute, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Both states report ShowGraph2D. Listeners should read IsShow2DGraph, which also takes the
    ''' check box's Enabled state into account.
    ''' </summary>
    Protected Overridable Sub OnChkShow2DGraphCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShow2DGraph.CheckStateChanged
        If Not mvarFirstPass Then
            Exit Sub
        End If
        Select Case chkShow2DGraph.CheckState
            Case CheckState.Checked
                OnPropertyChanged(PropertyEnum.ShowGraph2D, Nothing)
            Case CheckState.Unchecked
                OnPropertyChanged(PropertyEnum.ShowGraph2D, Nothing)
        End Select
    End Sub

#Region " Public Member : Read only "

    Public Overridable ReadOnly Property IsMeasureInColumn() As Boolean
        Get
            Return RBMeasureInColumns.Checked
        End Get
    End Property

    Public Overridable ReadOnly Property IsAutoExecution() As Boolean
        Get
            Return chkExecuteAutomatically.Checked
        End Get
    End Property

    Public Overridable ReadOnly Property IsDiscardEmptyRows() As Boolean
        Get
            Return chkDiscardRows.Checked
        End Get
    End Property

    Public Overridable ReadOnly Property IsDiscardEmptyColumn() As Boolean
        Get
            Return chkDiscardColumns.Checked
        End Get
    End Property

    Public Overridable ReadOnly Property IsSetOrientedFunctionsInRows() As Boolean
        Get
            Return ChkFunctionsInRows.Checked
        End Get
    End Property

    Public Overridable ReadOnly Property IsSetOrientedFunctionsInColumns() As Boolean
        Get
            Return ChkFunctionsInColumns.Checked
        End Get
    End Property

    Public Overridable ReadOnly Property IsDistinctMembers() As Boolean
        Get
            Return chkDistinctMembers.Checked
        End Get
    End Property

    Public Overridable ReadOnly Property IsShow2DGraph() As Boolean
        Get
            ' A checked but disabled box counts as off. For example, Checked True and Enabled
            ' False returns False.
            Return (chkShow2DGraph.Enabled AndAlso chkShow2DGraph.Checked)
        End Get
    End Property

    Public Overridable ReadOnly Property IsShowCurrentRowMemberGraph() As Boolean
        Get
            Return chkShowCurrentRowMemberGraph.Checked
        End Get
    End Property

    Public Overridable ReadOnly Property IsShowCurrentColumnMemberGraph() As Boolean
        Get
            Return chkShowCurrentColumnMemberGraph.Checked
        End Get
    End Property

#End Region

    Protected Overridable Sub OnLabelExecute(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelExecute.Click
        ' The click is ignored while the label is disabled, which keeps manual execution from
        ' being requested while automatic execution is checked.
        If Not LabelExecute.Enabled Then Exit Sub
        OnPropertyChanged(PropertyEnum.ExecuteManually, Nothing)
    End Sub

    ''' <summary>
    ''' This is the single point where PropertyChanged is raised; every handler in this class goes
    ''' through it, so an override can filter or augment all notifications. MyData is passed ByRef
    ''' to the event.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
        RaiseEvent PropertyChanged(Me, MyProperty, MyData)
    End Sub

#Region " Enumerators "

    ''' <summary>
    ''' Each value names the setting reported by PropertyChanged. The numbers are set explicitly, so
    ''' each member keeps the same integer value even if members are reordered.
    ''' </summary>
    Public Enum PropertyEnum
        DiscardEmptyRows = 0
        DiscardEmptyColumns = 1
        AllowDistinctMembers = 2
        ShowGraph2D = 3
        ShowCurrentRowMemberGraph = 4
        ShowCurrentColumnMemberGraph = 5
        Execute = 6
        ExecuteManually = 7
        MeasureLocationColumn = 8
        MeasureLocationRow = 9
        SetOrientedFunctionsInRows = 10
        SetOrientedFunctionsInColumns = 11
        ShowGraph2DTooltip = 12
        ShowCurrentRowMemberGraphTooltip = 13
        ShowCurrentColumnMemberGraphTooltip = 14
        ShowTableToolTip = 15
        Properties = 16
        StatusInfo = 17
    End Enum

#End Region

End Class

End Namespace
