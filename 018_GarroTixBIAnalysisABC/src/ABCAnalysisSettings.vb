''' <summary>
''' Lets the user edit two limits of a shared ABC analysis parameter object, MaxNodes and
''' MaxMembers, through two numeric controls. Both ValueChanged handlers enable Apply only while
''' either control differs from the stored value. Apply writes both values back into the same
''' object, then raises PropertyChanged so listeners can rerun the analysis with the new limits.
''' </summary>
Public Class ABCAnalysisSettings
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderPanel

#Region "Member"
    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used; the ValueChanged handlers then
    ''' exit at once.
    ''' </summary>
    Private mvarABCAnalysisParameter As ABCAnalysisParameter
#End Region

#Region "Events"
    ''' <summary>
    ''' MyData is always Nothing when the event is raised from Apply.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As ABCAnalysisSettings, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
    Event PropertyChanged As PropertyChangeHandler

    Enum PropertyEnum
        ValueChanged
    End Enum
#End Region

#Region "Gui"
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.

    End Sub

    Public Sub New(ByRef MyABCAnalysisParameter As ABCAnalysisParameter)
        MyBase.New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
        mvarABCAnalysisParameter = MyABCAnalysisParameter
        ' The field is assigned before this, so setting each control fires its handler. After the
        ' first line Apply may turn on, and after the second it turns off again once both values
        ' match. If a value falls outside a control's range, the exception is swallowed and the
        ' controls keep their designer values.
        Try
            NUDChildren.Value = mvarABCAnalysisParameter.MaxNodes
            NUDMaxMembers.Value = mvarABCAnalysisParameter.MaxMembers
        Catch ex As Exception

        End Try
    End Sub

    Private Sub NUDChildren_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDChildren.ValueChanged
        If mvarABCAnalysisParameter Is Nothing Then Exit Sub
        ' For example, with MaxNodes 10, changing Children to 12 enables Apply, and changing it
        ' back to 10 disables it again if MaxMembers also matches.
        If Convert.ToInt32(NUDChildren.Value) <> mvarABCAnalysisParameter.MaxNodes Then
            ButtonApply.Enabled = True
        ElseIf Convert.ToInt32(NUDMaxMembers.Value) <> mvarABCAnalysisParameter.MaxMembers Then
            ButtonApply.Enabled = True
        Else
            ButtonApply.Enabled = False
        End If

    End Sub

    Private Sub NUDMaxMembers_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDMaxMembers.ValueChanged
        If mvarABCAnalysisParameter Is Nothing Then Exit Sub
        If Convert.ToInt32(NUDChildren.Value) <> mvarABCAnalysisParameter.MaxNodes Then
            ButtonApply.Enabled = True
        ElseIf Convert.ToInt32(NUDMaxMembers.Value) <> mvarABCAnalysisParameter.MaxMembers Then
            ButtonApply.Enabled = True
        Else
            ButtonApply.Enabled = False
        End If
    End Sub

#End Region


#Region "Public Properties"
    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' Recalculate runs only on a real change, so assigning the same value costs nothing.
            If Not (mvarShowHeaders = Value) Then
                mvarShowHeaders = Value
                Recalculate(True)
            End If
        End Set
    End Property

    Public Overridable Property Caption() As String
        Get
            Return SHTitle.Text
        End Get
        Set(ByVal Value As String)
            SHTitle.Text = Value
        End Set
    End Property

    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            Return mvarABCAnalysisParameter
        End Get
    End Property


#End Region

    Private Sub ButtonApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApply.Click
        mvarABCAnalysisParameter.MaxNodes = Convert.ToInt32(NUDChildren.Value)
        mvarABCAnalysisParameter.MaxMembers = Convert.ToInt32(NUDMaxMembers.Value)
        ' Both values are stored before the event fires, so handlers read the new limits from the
        ' parameter object.
        RaiseEvent PropertyChanged(Me, PropertyEnum.ValueChanged, Nothing)
        ButtonApply.Enabled = False
    End Sub

    Public Sub ResetLocalization()
        ' If a resource lookup fails, later texts are skipped and keep their earlier values.
        Try
            Me.Caption = My.Resources.CubePlayerLocalization.ELEMENT_SETTINGS
            Me.LabelChildMembers.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHILD_MEMBERS
            Me.LabelMaxMembers.Text = My.Resources.CubePlayerLocalization.ELEMENT_MAX_MEMBERS
            Me.ButtonApply.Text = My.Resources.CubePlayerLocalization.ELEMENT_APPLY
        Catch ex As Exception

        End Try
    End Sub
End Class
