' Edits the parameter values of the query-parameter dialog, shows the default or current MDX, and
' handles OK, Cancel, Help and localization. The user picks a row in the grid; the QueryParameter
' property maps that row to an item of mvarQueryParameters. OnLabelChange calls
' ChangeQueryParameter, which opens a popup chosen by the parameter's substitution mode. The
' chosen value is written to MdxParameterCurrentValue and txtCurrentValue, and then
' InitialiseCurrentMdx is called. On OK, hidden parameters are filled from the parameters they
' link to, the element finder is accepted, and the parent receives CurrentMdx as its parameterised
' command before the form hides. mvarQueryParameters, dataSource, binder, grid and mvarDialogOk
' are shared by all these members.
Imports System.Windows.Forms
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Client
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimension
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Context
Imports GarroTix.Dialogs.MSOlap80
Imports GarroTix.Forms.FormBase
Imports GarroTix.Utility.Documents

Partial Public Class DialogSelectQueryParameters1
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' For each hidden parameter, it finds its partner through LinkedTo. With a
    ''' "link_to_uniquename" link, the partner's current value and caption are copied. With any
    ''' other link, the value comes from the dataSource entry whose Name equals the partner's
    ''' MdxParameterName. Either way the parameter is marked included. Any exception ends the whole
    ''' loop, so parameters after the failing one stay unchanged, and only a message box reports it.
    ''' </summary>
    Public Sub ReplaceHiddenParams(ByRef m As QueryParameters)
        Try
            For Each qp As QueryParameter In m
                If qp.IsHidden Then
                    Dim qpAux As QueryParameter = m.Item(qp.LinkedTo)
                    If Not qpAux Is Nothing Then
                        Dim v As String = ""
                        If qp.LinkedType <> "link_to_uniquename" Then
                            ' Only the first matching document parameter is used. If none matches,
                            ' v stays empty, so the hidden parameter gets an empty value and
                            ' caption but is still included.
                            For Each p As GarroTix.Utility.Documents.Parameters.DocumentParameter In dataSource
                                If p.Name = qpAux.MdxParameterName Then
                                    v = p.Value.ToString
                                    Exit For
                                End If
                            Next
                            v = v.Trim
                            qp.MdxParameterCurrentValue = v
                            qp.CurrentCaption = v
                            qp.MdxParameterIsIncluded = True
                        Else
                            qp.MdxParameterCurrentValue = qpAux.MdxParameterCurrentValue
                            qp.CurrentCaption = qpAux.CurrentCaption
                            qp.MdxParameterIsIncluded = True
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Hidden", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Works like ReplaceHiddenParams, except that for non-unique-name links the value is the
    ''' partner parameter's trimmed Caption instead of a dataSource lookup. This lets it run when no
    ''' document parameters are bound.
    ''' </summary>
    Public Sub ReplaceHiddenParamsNoDataSource(ByVal m As QueryParameters)
        Try
            For Each qp As QueryParameter In m
                If qp.IsHidden Then
                    Dim qpAux As QueryParameter = m.Item(qp.LinkedTo)
                    If Not qpAux Is Nothing Then
                        If qp.LinkedType <> "link_to_uniquename" Then
                            Dim v As String = ""
                            v = qpAux.Caption
                            v = v.Trim
                            qp.MdxParameterCurrentValue = v
                            qp.CurrentCaption = v
                            qp.MdxParameterIsIncluded = True
                        Else
                            qp.MdxParameterCurrentValue = qpAux.MdxParameterCurrentValue
                            qp.CurrentCaption = qpAux.CurrentCaption
                            qp.MdxParameterIsIncluded = True
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Hidden-NoDataSource", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when either the collection or its parent is missing, so the radio
    ''' handler can always assign the result to the editor.
    ''' </summary>
    Public ReadOnly Property DefaultMdx() As String
        Get
            If mvarQueryParameters Is Nothing Then
                Return ""
            End If
            If mvarQueryParameters.Parent Is Nothing Then
                Return ""
            End If
            Return mvarQueryParameters.Parent.DefaultMdxCommand
        End Get
    End Property

    ''' <summary>
    ''' The parent's live MdxCommand. OnButtonOkClick stores this value as the parent's
    ''' parameterised command.
    ''' </summary>
    Public ReadOnly Property CurrentMdx() As String
        Get
            If mvarQueryParameters Is Nothing Then
                Return ""
            End If
            If mvarQueryParameters.Parent Is Nothing Then
                Return ""
            End If
            Return mvarQueryParameters.Parent.MdxCommand
        End Get
    End Property

    ''' <summary>
    ''' Row 0 of the grid is its header, so grid row n maps to collection item n-1. The mapping is
    ''' trusted only when the grid has exactly one extra row. For example, 3 parameters with
    ''' Rows.Count 4 and grid.Row 2 give item 1. On any mismatch it returns Nothing, and callers
    ''' such as ChangeQueryParameter then do nothing.
    ''' </summary>
    Public ReadOnly Property QueryParameter() As QueryParameter
        Get
            If grid.Row <= 0 Then
                Return Nothing
            Else
                If mvarQueryParameters.Count = grid.Rows.Count - 1 Then
                    Return mvarQueryParameters.Item(grid.Row - 1)
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Backed by the top panel's text. ResetLocalization overwrites it with the configuration file
    ''' name.
    ''' </summary>
    Public Property Caption() As String
        Get
            Return PanelTop.PanelText
        End Get
        Set(ByVal Value As String)
            PanelTop.PanelText = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the binder's current item as a document parameter, or Nothing when the binder has no
    ''' current position.
    ''' </summary>
    Public ReadOnly Property CurrentParameter() As GarroTix.Utility.Documents.Parameters.DocumentParameter
        Get
            Dim dp As GarroTix.Utility.Documents.Parameters.DocumentParameter = Nothing
            If binder.Current IsNot Nothing Then
                dp = CType(binder.Current, Utility.Documents.Parameters.DocumentParameter)
            End If
            Return dp
        End Get
    End Property

    ''' <summary>
    ''' Unlike QueryParameter, which follows the grid row, this follows the binder. It looks up the
    ''' query parameter whose key equals the document parameter's Name, so the two collections must
    ''' use the same names.
    ''' </summary>
    Public ReadOnly Property CurrentQueryParameter() As QueryParameter
        Get
            Dim dp As GarroTix.Utility.Documents.Parameters.DocumentParameter = CurrentParameter
            Dim qp As QueryParameter = Nothing
            If Not dp Is Nothing Then
                qp = mvarQueryParameters.Item(dp.Name)
            End If
            Return qp
        End Get
    End Property

#Region "Radio events"
    Private Sub OnRBCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles RBDefaultMdx.CheckedChanged, RBCurrentMdx.CheckedChanged

        ' Both radios fire CheckedChanged when the choice switches. Each call loads the MDX of
        ' whichever radio is checked, with the default one tested first. If neither is checked,
        ' the editor is left as it is.
        Dim b As Boolean = True

        If b = RBDefaultMdx.Checked Then
            MdxQueryEditor.MdxCommand = DefaultMdx
        ElseIf b = RBCurrentMdx.Checked Then
            MdxQueryEditor.MdxCommand = CurrentMdx
        End If
    End Sub
#End Region

#Region "Localization"

    Private Sub OnLabelChange(ByVal sender As Object, ByVal e As EventArgs)
        ChangeQueryParameter()
    End Sub

    ''' <summary>
    ''' Restores the default value to both the text box and the parameter before calling
    ''' ResetCurrentMdx. Nothing happens when no valid grid row is selected.
    ''' </summary>
    Private Sub OnLabelReset(ByVal sender As Object, ByVal e As EventArgs)
        If QueryParameter Is Nothing Then Exit Sub
        txtCurrentValue.Text = QueryParameter.MdxParameterDefaultValue
        QueryParameter.MdxParameterCurrentValue = QueryParameter.MdxParameterDefaultValue
        ResetCurrentMdx()
    End Sub

    ''' <summary>
    ''' Hides instead of closing, so the caller can still read mvarDialogOk and the parameters from
    ''' the live form.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        Try
            ' "hr-HR" opens the Croatian help. The invariant culture (empty name), any other
            ' culture, or no culture at all fall through to English. Errors from showing help are
            ' swallowed.
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    Case "hr-HR"
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.dialog_select_query_parameters, Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                        Exit Sub
                    Case ""
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.dialog_select_query_parameters, Connectors.MSOlap80.Constants.LanguageEnum.English)
                        Exit Sub
                End Select
            End If
            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.dialog_select_query_parameters, Connectors.MSOlap80.Constants.LanguageEnum.English)
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        ' Returning here leaves mvarDialogOk unchanged and the form open.
        If mvarQueryParameters Is Nothing Then Exit Sub 'can happen on exit (if dialog has no parameters to show, empty dialog-usually reports without parameters)
        If mvarQueryParameters.Count <= 0 Then Exit Sub

        ' Each stage has its own Try, so a failure is reported and the later stages still run. The
        ' order is: hidden values are resolved first, then the element finder is accepted, and
        ' only then is CurrentMdx copied to the parent.
        Try
            ReplaceHiddenParams(mvarQueryParameters)
        Catch ex As Exception
            MessageBox.Show("Button OK, replace hidden", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            If elementFinder.Visible Then
                Me.ef_OnAccept()
            End If
        Catch ex As Exception
            MessageBox.Show("Button OK, ef_onAccept", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        mvarQueryParameters.Parent.ParemeterisedMdxCommand = CurrentMdx
        ' The result counts as accepted before the closing loop runs, so a failure in the loop
        ' below still leaves mvarDialogOk True.
        mvarDialogOk = True

        Try
            ' Every parameter is flagged as executed. The grid is then removed from Controls
            ' before the form hides and closes.
            For Each qp As QueryParameter In mvarQueryParameters
                qp.IsExecuted = True
            Next
            Me.Controls.Remove(grid)
            Me.Hide()
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Button OK, For, qp", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Enter
                ' Enter is ignored while the element finder's criteria box has focus, so typing a
                ' search doesn't accept the dialog. It also does nothing when the OK button is
                ' disabled.
                If elementFinder.CriteriaFocused Then Exit Sub
                If ButtonOk.Enabled Then
                    OnButtonOkClick(Nothing, EventArgs.Empty)
                End If
            Case Windows.Forms.Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Windows.Forms.Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

    ''' <summary>
    ''' Builds the panel title from the configuration file name. The path is split on backslashes
    ''' and the last part is kept, then ".editor-cfg" and ".dashboard-cfg" are removed wherever they
    ''' occur. For example, "reports\sales.editor-cfg" becomes " sales". Any exception silently
    ''' skips the remaining label updates.
    ''' </summary>
    Public Sub ResetLocalization() Implements Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        Dim qps As QueryParameters = mvarQueryParameters
        Try
            Dim path As String = ""

            If Not qps Is Nothing Then
                If Not qps.Parent Is Nothing Then
                    If Not qps.Parent.ItemFile Is Nothing Then
                        path = qps.Parent.ItemFile
                        Dim p() As String = Split(path, "\")

                        If p.Length > 0 Then
                            path = p(p.Length - 1)
                            path = Replace(path, ".editor-cfg", "")
                            path = Replace(path, ".dashboard-cfg", "")
                        End If
                    End If
                End If
            End If
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SELECT_QUERY_PARAMETERS_TITLE

            'PanelTop
            PanelTop.Font = New Drawing.Font(PanelTop.Font.FontFamily.Name, 8.0F, GraphicsUnit.Point)

            ' The title font is fixed. The text colour follows the active ToolStrip renderer:
            ' yellow for the black Office2007 renderer, white otherwise.
            Dim fnt As Drawing.Font = New Drawing.Font("Tahoma", 16.0F)
            PanelTop.PanelFont = fnt
            If System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) Then
                PanelTop.PanelForeColor = Drawing.Color.White
            ElseIf System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) Then
                PanelTop.PanelForeColor = Drawing.Color.Yellow
            Else
                PanelTop.PanelForeColor = Drawing.Color.White
            End If

            PanelTop.PanelText = " " & path

            btnChange.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHANGE
            LabelCurrentValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_CURRENT_VALUE
            LabelDefaultValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_DEFAULT_VALUE
            LabelItemType.Text = My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE
            LabelParameterDataType.Text = My.Resources.CubePlayerLocalization.ELEMENT_DATATYPE
            btnReset.Text = My.Resources.CubePlayerLocalization.ELEMENT_RESET
            LabelSubstitutionMode.Text = My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION

            tpParameters.Title = My.Resources.CubePlayerLocalization.TAB_PARAMETERS
            tpMdxCommand.Title = My.Resources.CubePlayerLocalization.TAB_MDX_COMMAND
            RBCurrentMdx.Text = My.Resources.CubePlayerLocalization.TAB_CURRENT
            RBDefaultMdx.Text = My.Resources.CubePlayerLocalization.TAB_DEFAULT

            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ' The element finder follows this dialog's language. It receives the stored field, not
            ' a value derived from the current culture.
            elementFinder.SelectedLanguage = mvarSelectedLanguage

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The setter acts only when the value changes. It maps the language to mvarCulture: English to
    ''' the invariant culture (empty name), and the other listed languages to their specific
    ''' cultures. A language outside the list keeps the previous culture, or the invariant culture
    ''' on first use. It doesn't relabel any controls itself.
    ''' </summary>
    Public Property SelectedLanguage() As Connectors.MSOlap80.Constants.LanguageEnum Implements Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As Connectors.MSOlap80.Constants.LanguageEnum)
            If mvarSelectedLanguage <> Value Then
                mvarSelectedLanguage = Value
                If mvarCulture Is Nothing Then
                    mvarCulture = Globalization.CultureInfo.CurrentCulture
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                End If
                Select Case mvarSelectedLanguage
                    Case Connectors.MSOlap80.Constants.LanguageEnum.English
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.Croatian
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.French
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.German
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.Spanish
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Dispatches on the selected parameter's substitution mode. "within" opens the predefined
    ''' list, "mdx" opens the MDX substitution list, and "simple_match" and "all" share the
    ''' item-type branch. Any other mode changes nothing.
    ''' </summary>
    Private Sub ChangeQueryParameter()
        If QueryParameter Is Nothing Then Exit Sub

        Select Case QueryParameter.MdxParameterSubstitutionMode
            Case QueryParameterSubstitutionModeEnumeration.within
                ChangeQueryParameterList()
            Case QueryParameterSubstitutionModeEnumeration.mdx
                ChangeQueryParameterMDX()
            Case QueryParameterSubstitutionModeEnumeration.simple_match, QueryParameterSubstitutionModeEnumeration.all
                ChangeQueryParameterSingleALL()
        End Select
    End Sub

    Private Sub ChangeQueryParameterList()
        ' The text box value is the fallback, so cancelling the popup writes back whatever the box
        ' already holds.
        Dim v As String = txtCurrentValue.Text
        Dim qp1 As QueryParameter = QueryParameter

        Dim dialog As DialogPopupParamPredefinedList = New DialogPopupParamPredefinedList(qp1)
        dialog.ImageList16 = Me.ImageList16
        dialog.ImageList16Olap = Me.ImageList16Olap
        dialog.InitialiseSubstitutionList()
        dialog.ShowDialog(Me)
        ' MdxCommand is read before the popup is closed, removed from the owned forms and
        ' disposed.
        If dialog.DialogOk Then
            v = dialog.MdxCommand
        End If
        dialog.Close()
        Me.RemoveOwnedForm(dialog)
        dialog.Dispose()
        dialog = Nothing

        QueryParameter.MdxParameterCurrentValue = v
        txtCurrentValue.Text = QueryParameter.MdxParameterCurrentValue
        InitialiseCurrentMdx(Nothing)
    End Sub

    Private Sub ChangeQueryParameterMDX()
        Dim v1 As String

        v1 = txtCurrentValue.Text

        Dim qp1 As QueryParameter = QueryParameter

        Dim dialog As DialogPopupParamPredefinedList = New DialogPopupParamPredefinedList(qp1)
        dialog.ImageList16 = Me.ImageList16
        dialog.ImageList16Olap = Me.ImageList16Olap

        ' The wait cursor is shown only while the substitution MDX is prepared, not while the
        ' popup is open.
        Me.Cursor = Cursors.WaitCursor
        dialog.InitialiseSubstitutionMDX()
        Me.Cursor = Cursors.Default

        dialog.ShowDialog(Me)

        If dialog.DialogOk Then
            v1 = dialog.MdxCommand
        End If

        dialog.Close()
        Me.RemoveOwnedForm(dialog)
        dialog.Dispose()
        dialog = Nothing


        QueryParameter.MdxParameterCurrentValue = v1
        txtCurrentValue.Text = v1
        InitialiseCurrentMdx(Nothing)
    End Sub

    Private Sub ChangeQueryParameterSingleALL()
        'get the newly selected value
        Select Case QueryParameter.MdxParameterItemType
            Case QueryParameterItemTypeEnumeration.MeasureType
                Dim dialog As DialogPopupParamListView = New DialogPopupParamListView(QueryParameter)
                dialog.ImageList16 = Me.ImageList16
                dialog.ImageList16Olap = Me.ImageList16Olap
                dialog.InitialiseControlState()
                dialog.ShowDialog(Me)

                If dialog.DialogOk Then
                    QueryParameter.MdxParameterCurrentValue = dialog.MdxCommand
                    InitialiseCurrentMdx(Nothing)
                Else
                    QueryParameter.MdxParameterCurrentValue = txtCurrentValue.Text
                    InitialiseCurrentMdx(Nothing)
                End If

                dialog.Close()
                Me.RemoveOwnedForm(dialog)
                dialog.Dispose()
                dialog = Nothing
            Case QueryParameterItemTypeEnumeration.CombinationType
                Dim s As String = GetAvailableMemberNames(QueryParameter)
                ' An empty result from GetAvailableMemberNames keeps the text box value instead of
                ' clearing the parameter.
                If s <> "" Then
                    QueryParameter.MdxParameterCurrentValue = s
                Else
                    QueryParameter.MdxParameterCurrentValue = txtCurrentValue.Text
                End If
                InitialiseCurrentMdx(Nothing)
            Case Else
                Dim v As String = txtCurrentValue.Text

                Dim dialog As DialogPopupParamHeirarchyMembers = New DialogPopupParamHeirarchyMembers(QueryParameter)
                dialog.ImageList16 = Me.ImageList16
                dialog.ImageList16Olap = Me.ImageList16Olap
                dialog.InitialiseControlState()
                dialog.ShowDialog(Me)

                If dialog.DialogOk Then
                    v = dialog.MdxCommand

                    ' WithMembers and the parent's CheckParamWithMembers flag are set only when
                    ' the popup returns at least one member. An empty or missing list leaves the
                    ' earlier WithMembers unchanged.
                    If dialog.WithMembers IsNot Nothing AndAlso dialog.WithMembers.Count > 0 Then
                        QueryParameter.Parent.CheckParamWithMembers = True
                        QueryParameter.WithMembers = dialog.WithMembers
                    End If

                End If
                QueryParameter.MdxParameterCurrentValue = v
                InitialiseCurrentMdx(Nothing)
                dialog.Close()
                Me.RemoveOwnedForm(dialog)
                dialog.Dispose()
                dialog = Nothing
        End Select

        ' Whichever branch ran, the text box is refreshed from the parameter so the two stay in
        ' step.
        txtCurrentValue.Text = QueryParameter.MdxParameterCurrentValue
    End Sub

    Public Sub SetButtonIcons()
        Try
            ' Uses fixed indexes 167 to 169 of ImageList16. Any failure, such as a missing list or
            ' image, leaves the buttons without icons and raises no error.
            ButtonHelp.Image = ImageList16.Images.Item(167)
            ButtonOk.Image = ImageList16.Images.Item(168)
            ButtonCancel.Image = ImageList16.Images.Item(169)
            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
        End Try
    End Sub

    Public Property SelectedPName() As String
        Get
            Return selectedParamName
        End Get
        Set(ByVal value As String)
            selectedParamName = value
        End Set
    End Property
    ''' <summary>
    ''' Finds the position of the document parameter with the given name and selects the grid row
    ''' one below it, because row 0 is the header. For example, names A, B, C and pname "B" give
    ''' temp 1 and row 2. The loop doesn't stop early, so with duplicate names the last match wins.
    ''' An unknown name selects nothing.
    ''' </summary>
    Public Sub SetSelectedParam(ByVal pname As String)
        Dim temp As Integer = -1
        Dim count As Integer = 0
        For Each dp As GarroTix.Utility.Documents.Parameters.DocumentParameter In dataSource
            If dp.Name = pname Then
                temp = count
            End If
            count += 1
        Next
        If temp > -1 Then
            grid.Select(temp + 1, 0)
        End If
    End Sub

    ''' <summary>
    ''' Turns GetCaptions' result into text. Nothing gives ErrorMessage_NoConnectionForGetCaption,
    ''' and a value that is not a list gives its ToString. For a list: one item gives its ToString;
    ''' more than 4 items give the first plus a count, so 7 items give "&lt;first&gt; and 6 more
    ''' elements". Two to four items give their IBaseOlapElement captions joined by line breaks. An
    ''' empty list gives an empty string.
    ''' </summary>
    Public Function GetStringCaption(ByVal qp As QueryParameter) As String
        Dim captionValue As Object = GetCaptions(qp)
        If captionValue Is Nothing Then Return ErrorMessage_NoConnectionForGetCaption
        If TypeOf (captionValue) Is IList Then
            Dim temp As IList = CType(captionValue, IList)
            Dim cap As String = ""
            Dim i As Integer = 0
            If temp.Count = 1 Then
                cap = temp.Item(0).ToString
            ElseIf temp.Count > 4 Then
                cap = temp.Item(0).ToString & " and " & (temp.Count - 1).ToString & " more elements"
            Else
                For Each itm As Object In temp
                    Dim obe As IBaseOlapElement = CType(itm, IBaseOlapElement)
                    cap += obe.Caption
                    If i < (temp.Count - 1) Then cap += vbCrLf
                    i += 1
                Next
            End If
            Return cap
        Else
            Dim t As String = captionValue.ToString
            captionValue = Nothing
            Return t
        End If
    End Function

End Class
