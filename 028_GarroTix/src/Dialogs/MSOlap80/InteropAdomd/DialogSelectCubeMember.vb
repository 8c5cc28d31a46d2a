' Lets the user pick one item (a member, a level, a local calculated member or a local calculated
' set) from an OLAP cube, using two CalculatedDimensionSource controls: one on a standard
' dimension tab and one on a time dimension tab. The constructor stores the cube and a
' function-type string. InitialiseControls must then run before each showing to rebuild both
' sources. Each PropertyChanged event from either source replaces the single shared selection and
' recomputes whether OK is enabled. OK and Cancel set mvarDialogOk and hide the form, after which
' the caller reads whichever typed property matches the selection.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.FormBase
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Dialogs.MSOlap80.InteropAdomd
    Partial Public Class DialogSelectCubeMember
        Inherits DialogPopupBaseTab

        ''' <summary>
        ''' Both sources are WithEvents so OnDimensionProperty receives PropertyChanged from each.
        ''' Because InitialiseControls assigns new instances to these fields, the handlers move to
        ''' the new controls on each rebuild.
        ''' </summary>
        Private WithEvents mvarStandardDimensionSource As CalculatedDimensionSource                                                               'pointer to dimension source
        Private WithEvents mvarTimeDimensionSource As CalculatedDimensionSource                                                                   'pointer to dimension source
        Private mvarCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube                                                              'pointer to cube
        ''' <summary>
        ''' Holds the last data raised by either tab, so the two tabs share one selection. The typed
        ''' properties and both button routines compare its exact runtime type.
        ''' </summary>
        Private mvarSelectedItem As Object                                                                                                       'pointer to selected item
        ''' <summary>
        ''' FunctionT is compared only against "NonEmpty" and "DDLevel". With the default "P", a
        ''' level never enables OK, while members and local calculated members or sets do.
        ''' </summary>
        Dim FunctionT As String = "P"

        Public Sub New(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, Optional ByVal FunctionType As String = "P")
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
            FunctionT = FunctionType
            mvarCube = MyCube
            TabControlMain.SelectedPageIndex = 0
            ' Until a source raises PropertyChanged, all four typed properties return Nothing.
            mvarSelectedItem = Nothing
            ' KeyPreview lets the form's KeyDown see keys before the focused tree does, so Enter
            ' and Escape work from any child control.
            Me.KeyPreview = True
        End Sub

        ''' <summary>
        ''' Only Enter and Escape are acted on. e.Handled is never set, so other keys still reach
        ''' the focused control.
        ''' </summary>
        Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            'discard all keys except enter
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.Enter
                    ' OnButtonOkClick checks FunctionT only for levels, so the Enabled test here is what
                    ' applies the UpdateButtonStatus rules to Enter.
                    If ButtonOk.Enabled = True Then OnButtonOkClick(Nothing, System.EventArgs.Empty)
                Case System.Windows.Forms.Keys.Escape
                    ' Escape behaves exactly like the Cancel button: mvarDialogOk is cleared and
                    ' the form is hidden.
                    OnButtonCancelClick(Nothing, System.EventArgs.Empty)
            End Select
        End Sub


        '----------------------------
        ' PROPERTY Cube
        '
        ' PURPOSE - ACCESSSOR
        '----------------------------
        Public ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
            Get
                Cube = mvarCube
            End Get


        End Property

        Public ReadOnly Property Member() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
            Get
                If mvarSelectedItem Is Nothing Then Return Nothing
                ' GetType Is compares exact types, so an instance of a derived type also yields
                ' Nothing. At most one of the four typed properties returns a value for any given
                ' selection; for example, a LocalCalculatedMember makes Member return Nothing and
                ' LocalCalculated_Member return the item.
                If mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) = False Then Return Nothing
                Return mvarSelectedItem
            End Get


        End Property

        Public ReadOnly Property LocalCalculated_Member() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember
            Get
                If mvarSelectedItem Is Nothing Then Return Nothing
                If mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember) = False Then Return Nothing
                Return mvarSelectedItem
            End Get


        End Property

        Public ReadOnly Property LocalCalculated_Set() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet
            Get
                If mvarSelectedItem Is Nothing Then Return Nothing
                If mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) = False Then Return Nothing
                Return mvarSelectedItem
            End Get

        End Property

        Public ReadOnly Property Level_Level() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
            Get
                If mvarSelectedItem Is Nothing Then Return Nothing
                If mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) = False Then Return Nothing
                Return mvarSelectedItem
            End Get

        End Property


        '----------------------------
        ' PROCEDURE InitialiseControls
        '
        ' PURPOSE - sets initial conditions
        ' and must be called before you show
        ' the form everytime
        '----------------------------
        Public Sub InitialiseControls()

            ' Exiting here also skips the localisation block below, so the form keeps its designer
            ' texts.
            If Cube Is Nothing Then Exit Sub

            ' Any exception while building is swallowed. A failure partway through can therefore
            ' leave one or both tab pages empty while the dialog still shows.
            Try

                ' Earlier instances are removed and disposed first, so calling this before every
                ' showing does not stack duplicate controls in the tab pages.
                If mvarStandardDimensionSource IsNot Nothing Then
                    STPStandard.Controls.Remove(mvarStandardDimensionSource)
                    mvarStandardDimensionSource.Dispose()
                End If
                If mvarTimeDimensionSource IsNot Nothing Then
                    STPTime.Controls.Remove(mvarTimeDimensionSource)
                    mvarTimeDimensionSource.Dispose()
                End If

                ' Both sources are built with identical flags and differ only in display mode: a
                ' member tree here, the time dimension for the second.
                mvarStandardDimensionSource = New CalculatedDimensionSource(Cube, DimensionSource.DisplayModeEnum.DisplayMemberTree, DimensionSource.DisplayDepthEnum.All, True, True, True, False, True, True)
                mvarStandardDimensionSource.ImageList16 = ImageList16
                mvarStandardDimensionSource.ImageList16Olap = ImageList16Olap
                mvarStandardDimensionSource.InitialiseControlState()
                'not doing this now will mean that the controls will not resize correctly
                'until the first time that they are viewed
                mvarStandardDimensionSource.PreparePopupMenu()
                mvarStandardDimensionSource.ResetLocalization()

                mvarTimeDimensionSource = New CalculatedDimensionSource(Cube, DimensionSource.DisplayModeEnum.DisplayTimeDimension, DimensionSource.DisplayDepthEnum.All, True, True, True, False, True, True)
                mvarTimeDimensionSource.ImageList16 = ImageList16
                mvarTimeDimensionSource.ImageList16Olap = ImageList16Olap
                mvarTimeDimensionSource.InitialiseControlState()
                'not doing this now will mean that the controls will not resize correctly
                'until the first time that they are viewed
                mvarTimeDimensionSource.PreparePopupMenu()
                mvarTimeDimensionSource.ResetLocalization()

                'stop all child controls from drawing borders and headings,
                'since this will be provided by the supertabcontrol
                mvarStandardDimensionSource.Dock = DockStyle.Fill
                mvarTimeDimensionSource.Dock = DockStyle.Fill

                mvarStandardDimensionSource.ShowHeaders = False
                mvarTimeDimensionSource.ShowHeaders = False

                ' Dragging out of the trees is turned off, while mouse clicks stay enabled on both
                ' sources.
                mvarStandardDimensionSource.AllowDrag = False
                mvarStandardDimensionSource.AllowMouseDown = True
                mvarTimeDimensionSource.AllowDrag = False
                mvarTimeDimensionSource.AllowMouseDown = True

                ' Each source is added to its tab page only after it is fully configured.
                STPStandard.Controls.Add(mvarStandardDimensionSource)
                STPTime.Controls.Add(mvarTimeDimensionSource)

            Catch ex As Exception

            End Try

            ' Kept in its own Try so that a failure while building the sources does not stop the
            ' captions from being set.
            Try

                'set the cube player default language text
                STPStandard.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_STANDARD_DIMENSION
                STPTime.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_TIME_DIMENSION
                ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
                ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
                ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

                Me.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_SELECT
                PanelTop.PanelText = "..." + My.Resources.CubePlayerLocalization.Z0003_ELEMENT_MEMBER

            Catch ex As Exception

            End Try

        End Sub


        '----------------------------
        ' SUBROUTINE OnDimensionProperty
        '
        ' PURPOSE
        '----------------------------
        Private Sub OnDimensionProperty(ByVal MySender As CalculatedDimensionSource, ByVal MyProperty As CalculatedDimensionSource.PropertyEnum, ByRef MyData As Object) Handles mvarStandardDimensionSource.PropertyChanged, mvarTimeDimensionSource.PropertyChanged
            ' Nothing is stored too, which clears any earlier selection. The last event from
            ' either tab wins.
            mvarSelectedItem = MyData 'this is either member tag, level or measure

            ' Runs before the event kind is examined, so the DialogOk branch tests an Enabled
            ' state that matches the new selection.
            UpdateButtonStatus()

            Select Case MyProperty

                ' A DialogOk request from a source closes the dialog only when the new selection
                ' passes the rules in UpdateButtonStatus.
                Case CalculatedDimensionSource.PropertyEnum.DialogOk
                    If MyData Is Nothing Then Exit Sub
                    If ButtonOk.Enabled = True Then OnButtonOkClick(Nothing, System.EventArgs.Empty)

                ' For DialogCancel, only the selection and button update above take effect; the
                ' dialog stays open.
                Case CalculatedDimensionSource.PropertyEnum.DialogCancel

                Case CalculatedDimensionSource.PropertyEnum.ShowProperty
                    If MyData Is Nothing Then Exit Sub
                    With MySender
                        ' The sender's image list is passed, so the property view uses the icons
                        ' of the tab that raised the event.
                        ShowProperty.ShowProperty(MyData, .ImageList16)
                    End With

            End Select


        End Sub

        ''' <summary>
        ''' Decides whether OK is enabled for the current selection and FunctionT. Members and local
        ''' calculated members or sets are accepted unless FunctionT is "DDLevel". Levels are
        ''' accepted only for "DDLevel", or for "NonEmpty" on a server that is not RelationalOLAP.
        ''' Any other type leaves OK disabled.
        ''' </summary>
        Private Sub UpdateButtonStatus()
            ' Starting disabled means an empty selection, or a type matched by none of the
            ' branches, keeps OK off.
            ButtonOk.Enabled = False
            If mvarSelectedItem Is Nothing Then
                'do nothing
            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Then
                ' Example: with "NonEmpty" and a RelationalOLAP cube, a selected level fails this
                ' test and the next one, so OK stays disabled. With "DDLevel", the same level
                ' enables OK.
                If mvarCube.ServerType <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.RelationalOLAP AndAlso FunctionT = "NonEmpty" Then
                    ButtonOk.Enabled = True
                ElseIf FunctionT = "DDLevel" Then
                    ButtonOk.Enabled = True
                Else
                    ButtonOk.Enabled = False
                End If
            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                ' In "DDLevel" mode only levels can be accepted, so every non-level type disables
                ' OK here and in the two branches below.
                If FunctionT = "DDLevel" Then
                    ButtonOk.Enabled = False
                Else
                    ButtonOk.Enabled = True
                End If

            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember) Then
                If FunctionT = "DDLevel" Then
                    ButtonOk.Enabled = False
                Else
                    ButtonOk.Enabled = True
                End If
            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) Then
                If FunctionT = "DDLevel" Then
                    ButtonOk.Enabled = False
                Else
                    ButtonOk.Enabled = True
                End If
            End If

        End Sub

        '----------------------------
        ' PROCEDURE ButtonCancelClick
        '
        ' PURPOSE
        '----------------------------
        Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
            ' Hide rather than Close keeps the form instance and its selection available for the
            ' caller to read.
            mvarDialogOk = False
            Me.Hide()
        End Sub

        ''' <summary>
        ''' Help has no action in this dialog.
        ''' </summary>
        Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        End Sub

        '----------------------------
        ' PROCEDURE ButtonOkClick
        '
        ' PURPOSE
        '----------------------------
        Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)

            'set return values with the 
            'a level can not be selected, when the MDX is NonEmpty, only a member can be selected
            If mvarSelectedItem Is Nothing Then
                'do nothing
            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Then
                ' A level closes the dialog here only on a non-RelationalOLAP server or when
                ' FunctionT is "DDLevel". Otherwise the dialog stays open and mvarDialogOk keeps
                ' its previous value.
                If mvarCube.ServerType <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.RelationalOLAP OrElse FunctionT = "DDLevel" Then
                    ' mvarDialogOk is set before Hide, so it already holds the result when the
                    ' form is hidden.
                    mvarDialogOk = True
                    Me.Hide()
                    'do nothing
                End If
            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                ' No FunctionT check is made for these types here. When this routine is reached
                ' from Enter or DialogOk, the Enabled test at the call site has already excluded
                ' them in "DDLevel" mode.
                mvarDialogOk = True
                Me.Hide()
            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember) Then
                mvarDialogOk = True
                Me.Hide()
            ElseIf mvarSelectedItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) Then
                mvarDialogOk = True
                Me.Hide()
            End If


        End Sub

        '----------------------------
        ' PROCEDURE SetButtonIcons
        '
        ' PURPOSE
        '----------------------------
        Public Sub SetButtonIcons()
            ' The fixed indexes require ImageList16 to hold at least 170 images. Otherwise the
            ' indexer throws, and the catch leaves the remaining buttons and the form icon unset.
            Try

                ButtonHelp.Image = ImageList16.Images(167)
                ButtonOk.Image = ImageList16.Images(168)
                ButtonCancel.Image = ImageList16.Images(169)

                'setup images for the form
                Me.Icon = CubePlayerIcon.GetCubePlayerIcon32()

            Catch ex As Exception

            End Try
        End Sub


    End Class
End Namespace
