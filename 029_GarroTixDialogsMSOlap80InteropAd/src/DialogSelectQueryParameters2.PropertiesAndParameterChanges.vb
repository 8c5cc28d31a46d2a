' Supplies the property accessors, button and keyboard handlers, localization and
' parameter-editing logic of the dialog in which the user picks values for an MDX query's
' parameters. The grid's binder supplies CurrentParameter, whose name is the key into
' mvarQueryParameters for CurrentQueryParameter. Changing a parameter opens a popup dialog chosen
' by its substitution mode and item type; the result goes into MdxParameterCurrentValue, is
' mirrored in txtCurrentValue, and the current MDX is rebuilt through InitialiseCurrentMdx. OK
' writes that MDX back to the collection's parent and marks every parameter executed. OK and
' Cancel both only hide the form, leaving mvarDialogOk for the caller to read.
Imports GarroTix.Forms.FormBase
Imports GarroTix.Utility.Documents.Parameters
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimension
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.Reflection
Imports System.Globalization
Imports GarroTix.Controls.MSOlap80

Partial Public Class DialogSelectQueryParameters2
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Passed on to every popup opened from this dialog, so they must be assigned before a
    ''' parameter is changed; SetButtonIcons also reads button images from ImageList16.
    ''' </summary>
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList

#Region "Atributes"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns the row the binder currently points at, cast to DocumentParameter, or Nothing when
    ''' the binder has no current row.
    ''' </summary>
    Public ReadOnly Property CurrentParameter() As DocumentParameter
        Get

            Dim p As DocumentParameter = Nothing
            If Not binder.Current Is Nothing Then
                p = CType(binder.Current, DocumentParameter)
            End If

            Return p

        End Get
    End Property

    ''' <summary>
    ''' Looks up the query parameter whose name matches the selected grid row, so it is Nothing
    ''' whenever no row is selected.
    ''' </summary>
    Public ReadOnly Property CurrentQueryParameter() As QueryParameter
        Get
            Dim p As DocumentParameter
            Dim qp As QueryParameter = Nothing
            p = CurrentParameter
            If Not p Is Nothing Then
                qp = mvarQueryParameters(p.Name)
            End If
            Return qp
        End Get
    End Property

#End Region

#Region "Form Locale"

    ''' <summary>
    ''' Both radio buttons share this handler; Select Case True loads the editor from whichever
    ''' button is checked, and does nothing if neither is.
    ''' </summary>
    Private Sub OnRBCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBDefaultMdx.CheckedChanged, RBCurrentMdx.CheckedChanged

        Select Case True
            Case RBDefaultMdx.Checked
                MdxQueryEditor.MdxCommand = Me.DefaultMdx
            Case RBCurrentMdx.Checked
                MdxQueryEditor.MdxCommand = Me.CurrentMdx
        End Select

    End Sub

    Private Sub OnLabelChange(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.ChangeQueryParameter()

    End Sub

    ''' <summary>
    ''' Restores the default value in both the text box and the parameter, then rebuilds the current
    ''' MDX through ResetCurrentMdx so the editor stays in step.
    ''' </summary>
    Private Sub OnLabelReset(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Me.QueryParameter Is Nothing Then
            Return
        End If

        Me.txtCurrentValue.Text = Me.QueryParameter.MdxParameterDefaultValue
        Me.QueryParameter.MdxParameterCurrentValue = Me.QueryParameter.MdxParameterDefaultValue
        Me.ResetCurrentMdx()

    End Sub


    ''' <summary>
    ''' Only hides the form, so the caller can still read mvarDialogOk (False here) after ShowDialog
    ''' returns.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Chooses the help language from the resource culture name and falls back to English; any
    ''' exception from the help call is swallowed so pressing Help never breaks the dialog.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs)
        Try
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    Case "hr-HR"
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, CType(50001, HTMLHelp.Mappings), LanguageEnum.Croatia)
                        Return
                    Case ""
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, CType(50001, HTMLHelp.Mappings), LanguageEnum.English)
                        Return
                End Select
            End If
            HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, CType(50001, HTMLHelp.Mappings), LanguageEnum.English)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' With no parameter collection, or an empty one, OK does nothing and the dialog stays open.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)
        If Me.mvarQueryParameters Is Nothing Then
            Return
        End If
        If Me.mvarQueryParameters.Count <= 0 Then
            Return
        End If

        ' Hidden parameters are replaced before the current MDX is copied to the parent.
        ReplaceHiddenParams(mvarQueryParameters)


        ' A visible element finder is accepted first, so its pending choice is included before the
        ' MDX is stored.
        If elementFinder.Visible Then
            ef_OnAccept()
        End If

        Me.mvarQueryParameters.Parent.ParemeterisedMdxCommand = Me.CurrentMdx

        mvarDialogOk = True

        ' Every parameter is flagged as executed, not only the one that was edited.
        For Each qp As QueryParameter In Me.mvarQueryParameters
            qp.IsExecuted = True
        Next

        Me.Hide()
    End Sub

    ''' <summary>
    ''' Enter is ignored while ButtonOk is disabled, which keeps the keyboard path consistent with
    ''' the mouse path.
    ''' </summary>
    Private Sub OnFormKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter
                If Me.ButtonOk.Enabled Then
                    Me.OnButtonOkClick(Nothing, EventArgs.Empty)
                End If
            Case Keys.Escape
                Me.OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
                Me.OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select

    End Sub

    ''' <summary>
    ''' Resets localization
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        ' Builds the panel caption from the file name of the parent's ItemFile. For example,
        ' "reports\Sales.editor-cfg" splits on the backslash to "Sales.editor-cfg", which becomes
        ' "Sales". When the collection, its parent or ItemFile is missing, s stays empty.
        Dim qps As QueryParameters

        qps = Me.mvarQueryParameters

        Try
            Dim s As String = ""
            If Not qps Is Nothing Then
                If Not qps.Parent Is Nothing Then
                    If Not qps.Parent.ItemFile Is Nothing Then
                        s = qps.Parent.ItemFile
                        Dim ss() As String = Split(s, "\")
                        If ss.Length > 0 Then
                            s = ss(ss.Length - 1)
                            s = Replace(s, ".editor-cfg", "")
                            s = Replace(s, ".dashboard-cfg", "")
                        End If
                    End If
                End If
            End If

            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SELECT_QUERY_PARAMETERS_TITLE

            ' The panel's base font is fixed at 8 points, while its caption text uses 16 point
            ' Tahoma.
            Me.PanelTop.Font = New Font(Me.PanelTop.Font.FontFamily.Name, 8, GraphicsUnit.Point)
            Dim panelFont As System.Drawing.Font = New Font("Tahoma", 16)
            Me.PanelTop.PanelFont = panelFont
            ' The caption colour depends on the active ToolStrip renderer: yellow for the black
            ' Office 2007 renderer and white for anything else.
            If ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) Then
                Me.PanelTop.PanelForeColor = Color.White
            ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) Then
                Me.PanelTop.PanelForeColor = Color.Yellow
            Else
                Me.PanelTop.PanelForeColor = Color.White
            End If
            Me.PanelTop.PanelText = " " & s

            Me.btnChange.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHANGE
            Me.LabelCurrentValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_CURRENT_VALUE
            Me.LabelDefaultValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_DEFAULT_VALUE
            Me.LabelItemType.Text = My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE
            Me.LabelParameterDataType.Text = My.Resources.CubePlayerLocalization.ELEMENT_DATATYPE
            Me.btnReset.Text = My.Resources.CubePlayerLocalization.ELEMENT_RESET
            Me.LabelSubstitutionMode.Text = My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION

            Me.tpParameters.Title = My.Resources.CubePlayerLocalization.TAB_PARAMETERS
            Me.tpMdxCommand.Title = My.Resources.CubePlayerLocalization.TAB_MDX_COMMAND
            Me.RBCurrentMdx.Text = My.Resources.CubePlayerLocalization.TAB_CURRENT
            Me.RBDefaultMdx.Text = My.Resources.CubePlayerLocalization.TAB_DEFAULT

            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ' Passes the dialog's language on to the element finder. Any exception during
            ' relabelling is swallowed, so missing resources leave the old texts in place.
            Me.elementFinder.SelectedLanguage = Me.mvarSelectedLanguage
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Registers resxculture
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return Me.mvarSelectedLanguage
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            ' Work is done only when the language really changes. An enum value not listed below
            ' keeps the previously created culture.
            If Me.mvarSelectedLanguage <> Value Then
                Me.mvarSelectedLanguage = Value
                If Me.mvarCulture Is Nothing Then
                    Me.mvarCulture = CultureInfo.CurrentCulture
                    Me.mvarCulture = CultureInfo.CreateSpecificCulture("")
                End If
                Select Case Me.mvarSelectedLanguage
                    Case LanguageEnum.English
                        Me.mvarCulture = CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatia
                        Me.mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.France
                        Me.mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.Germany
                        Me.mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spain
                        Me.mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property

#End Region

#Region "QueryParameter command"

    ''' <summary>
    ''' Sends the edit to the handler for the parameter's substitution mode. Modes that are not
    ''' listed, or a missing parameter, leave everything unchanged.
    ''' </summary>
    Private Sub ChangeQueryParameter()
        If Me.QueryParameter Is Nothing Then
            Return
        End If
        Select Case Me.QueryParameter.MdxParameterSubstitutionMode
            Case QueryParameterSubstitutionModeEnumeration.NameListSelection
                Me.ChangeQueryParameterList()
            Case QueryParameterSubstitutionModeEnumeration.ReplaceMDX
                Me.ChangeQueryParameterMDX()
            Case QueryParameterSubstitutionModeEnumeration.ReplaceNameSingleSelection, QueryParameterSubstitutionModeEnumeration.ReplaceALLSelection
                Me.ChangeQueryParameterSingleALL()
        End Select
    End Sub

    ''' <summary>
    ''' The text box value is kept as the fallback, so cancelling the list dialog re-applies the old
    ''' value instead of clearing it.
    ''' </summary>
    Private Sub ChangeQueryParameterList()
        Dim oldValue As String
        Dim dlg As DialogPopupParamPredefinedList

        oldValue = Me.txtCurrentValue.Text
        dlg = New DialogPopupParamPredefinedList(QueryParameter)
        dlg.ImageList16 = ImageList16
        dlg.ImageList16Olap = ImageList16Olap
        dlg.InitialiseSubstitutionList()

        dlg.ShowDialog(Me)

        If dlg.DialogOk Then
            oldValue = dlg.MdxCommand
        End If

        ' The popup is closed, detached from this owner and disposed on every path, so no popup
        ' outlives the call.
        dlg.Close()
        Me.RemoveOwnedForm(dlg)
        dlg.Dispose()
        dlg = Nothing

        Me.QueryParameter.MdxParameterCurrentValue = oldValue
        Me.txtCurrentValue.Text = Me.QueryParameter.MdxParameterCurrentValue
        Me.InitialiseCurrentMdx(Nothing)
    End Sub

    ''' <summary>
    ''' Shows a wait cursor only while the substitution MDX is being prepared, before the dialog is
    ''' shown.
    ''' </summary>
    Private Sub ChangeQueryParameterMDX()
        Dim dlg As DialogPopupParamPredefinedList
        Dim oldValue As String = Nothing

        oldValue = Me.txtCurrentValue.Text
        dlg = New DialogPopupParamPredefinedList(QueryParameter)
        dlg.ImageList16 = ImageList16
        dlg.ImageList16Olap = ImageList16Olap
        Me.Cursor = Cursors.WaitCursor
        dlg.InitialiseSubstitutionMDX()
        Me.Cursor = Cursors.Default

        dlg.ShowDialog(Me)

        If dlg.DialogOk Then
            oldValue = dlg.MdxCommand
        End If

        dlg.Close()
        Me.RemoveOwnedForm(dlg)
        dlg.Dispose()
        dlg = Nothing

        ' On cancel, oldValue still holds the text box value, so the parameter keeps its previous
        ' value.
        Me.QueryParameter.MdxParameterCurrentValue = oldValue
        Me.txtCurrentValue.Text = oldValue
        Me.InitialiseCurrentMdx(Nothing)
    End Sub

    ''' <summary>
    ''' For single or ALL substitution, the item type picks the editor: MemberIndex uses a list
    ''' view, MemberName uses GetAvailableMemberNames, and any other type uses the hierarchy member
    ''' picker.
    ''' </summary>
    Private Sub ChangeQueryParameterSingleALL()
        Dim oldValue As String
        Dim dlg As DialogPopupParamListView
        Dim dlgHeirarchy As DialogPopupParamHeirarchyMembers

        Select Case Me.QueryParameter.MdxParameterItemType
            Case QueryParameterItemTypeEnumeration.MemberIndex

                dlg = New DialogPopupParamListView(QueryParameter)
                dlg.ImageList16 = ImageList16
                dlg.ImageList16Olap = ImageList16Olap
                dlg.InitialiseControlState()

                dlg.ShowDialog(Me)

                If dlg.DialogOk Then
                    Me.QueryParameter.MdxParameterCurrentValue = dlg.MdxCommand
                    Me.InitialiseCurrentMdx(Nothing)
                Else
                    Me.QueryParameter.MdxParameterCurrentValue = Me.txtCurrentValue.Text
                    Me.InitialiseCurrentMdx(Nothing)
                End If

                dlg.Close()
                Me.RemoveOwnedForm(dlg)
                dlg.Dispose()
                dlg = Nothing

            Case QueryParameterItemTypeEnumeration.MemberName

                ' An empty result is treated as no choice, and the value from the text box is
                ' kept.
                oldValue = GetAvailableMemberNames(QueryParameter)
                If oldValue <> "" Then
                    Me.QueryParameter.MdxParameterCurrentValue = oldValue

                Else
                    Me.QueryParameter.MdxParameterCurrentValue = txtCurrentValue.Text
                End If
                Me.InitialiseCurrentMdx(Nothing)


            Case Else

                oldValue = Me.txtCurrentValue.Text
                dlgHeirarchy = New DialogPopupParamHeirarchyMembers(QueryParameter)
                dlgHeirarchy.ImageList16 = ImageList16
                dlgHeirarchy.ImageList16Olap = ImageList16Olap
                dlgHeirarchy.InitialiseControlState()

                dlgHeirarchy.ShowDialog(Me)

                If dlgHeirarchy.DialogOk Then
                    oldValue = dlgHeirarchy.MdxCommand
                    ' Extra members are copied only when the picker returns at least one. The
                    ' parent is then flagged through CheckParamWithMembers so it checks them.
                    If Not dlgHeirarchy.WithMembers Is Nothing AndAlso (dlgHeirarchy.WithMembers.Count > 0) Then
                        Me.QueryParameter.Parent.CheckParamWithMembers = True
                        Me.QueryParameter.WithMembers = dlgHeirarchy.WithMembers
                    End If
                End If

                Me.QueryParameter.MdxParameterCurrentValue = oldValue
                Me.InitialiseCurrentMdx(Nothing)

                dlgHeirarchy.Close()
                Me.RemoveOwnedForm(dlgHeirarchy)
                dlgHeirarchy.Dispose()
                dlgHeirarchy = Nothing
        End Select

        ' Each branch ends here, so the text box always shows the value stored on the parameter.
        Me.txtCurrentValue.Text = Me.QueryParameter.MdxParameterCurrentValue
    End Sub

#End Region

    ''' <summary>
    ''' Sets the button images and window icon. If the image list is missing or lacks those indices,
    ''' the exception is swallowed and the buttons keep their images.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images(167)
            Me.ButtonOk.Image = Me.ImageList16.Images(168)
            Me.ButtonCancel.Image = Me.ImageList16.Images(169)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception

        End Try

    End Sub

    Public Property SelectedPName() As String
        Get
            Return Me.selectedParamName
        End Get
        Set(ByVal value As String)
            Me.selectedParamName = value

        End Set
    End Property

    ''' <summary>
    ''' Scans the data source for pname. With duplicate names the last match wins, and an unknown
    ''' name selects nothing.
    ''' </summary>
    Public Sub SetSelectedParam(ByVal pname As String)
        Dim index As Integer = -1
        Dim i As Integer = 0

        For Each p As DocumentParameter In Me.dataSource
            If p.Name = pname Then
                index = i
            End If
            i += 1
        Next

        If index > -1 Then
            ' The grid row is one past the data source position. A match at position 2 selects
            ' grid row 3, column 0.
            Me.grid.Select(index + 1, 0)
        End If
    End Sub

    ''' <summary>
    ''' Turns the captions of a parameter's OLAP elements into display text. With no result, it
    ''' returns the no-connection message. A non-list result is returned through ToString.
    ''' </summary>
    Public Function GetStringCaption(ByVal qp As QueryParameter) As String
        Dim olapElements As Object = GetCaptions(qp)
        If olapElements Is Nothing Then
            Return ErrorMessage_NoConnectionForGetCaption
        Else

            If TypeOf (olapElements) Is IList Then

                Dim olapElementslist As IList = CType(olapElements, IList)
                Dim sb As String = ""
                Dim i As Integer = 0

                ' One element gives its ToString. More than four gives a summary: six elements
                ' give the first element followed by " and 5 more elements". Two to four give
                ' their captions joined by CRLF. An empty list falls into the loop and returns an
                ' empty string.
                If olapElementslist.Count = 1 Then
                    sb = olapElementslist(0).ToString
                ElseIf olapElementslist.Count > 4 Then
                    sb = olapElementslist(0).ToString & " and " & (olapElementslist.Count - 1).ToString & " more elements"
                Else
                    For Each o As Object In olapElementslist
                        ' Elements in a list of two to four must implement IBaseOlapElement, or
                        ' the cast throws.
                        Dim e As IBaseOlapElement = CType(o, IBaseOlapElement)

                        sb += e.Caption
                        ' The line break goes between captions only, so there is no trailing CRLF.
                        If i < olapElementslist.Count - 1 Then
                            sb += vbCrLf
                        End If
                        i += 1

                    Next
                End If
                Return sb
            Else
                Dim mstring As String = olapElements.ToString
                olapElements = Nothing
                Return mstring
            End If

        End If
    End Function


End Class
