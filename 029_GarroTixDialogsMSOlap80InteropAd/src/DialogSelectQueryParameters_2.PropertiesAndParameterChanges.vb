' Shows and edits the parameters of an MDX query in a dialog. The properties read the parameter
' collection in mvarQueryParameters, its parent command and the grid and binder selection. The
' Change handlers pick a popup by substitution mode and item type, write the chosen value back to
' the parameter and call InitialiseCurrentMdx. On OK, hidden parameters first take their values
' from the parameters they are linked to. The current MDX is then stored on the parent, every
' parameter is marked executed and the form closes. ResetLocalization and SelectedLanguage set the
' captions, colours and culture of the dialog.
Imports System.CodeDom.Compiler
Imports System.Globalization
Imports System.Resources
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports CubesPlayer.Office2007Renderer
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.WinForms
Imports GarroTix.Utility.Documents.Parameters
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CommandWrapper


Partial Public Class DialogSelectQueryParameters_2
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization


#Region " Private storage fields "
#End Region 'Private storage fields

#Region " Private methods"
#End Region 'Private methods

#Region " Controls"
#End Region 'Controls

#Region " Public methods"
    ''' <summary>
    ''' For each hidden parameter, finds the parameter named by its LinkedTo and then scans
    ''' dataSource for a DocumentParameter whose Name equals that parameter's MdxParameterName. If
    ''' several match, the last one wins; if none match, the value stays empty. The trimmed value
    ''' becomes both the current value and the caption, and the parameter is forced to be included.
    ''' Any exception ends the loop and shows a message, so parameters after the failing one keep
    ''' their old values.
    ''' </summary>
    Public Sub ReplaceHiddenParams(ByRef m As QueryParameters)
        Try
            For Each qp As QueryParameter In m
                If qp.IsHidden Then
                    Dim linked As QueryParameter = m.Item(qp.LinkedTo)
                    If (linked IsNot Nothing) Then
                        Dim linkedValue As String = ""
                        For Each p As DocumentParameter In dataSource
                            If p.Name = linked.MdxParameterName Then
                                linkedValue = p.Value.ToString
                            End If
                        Next
                        linkedValue = linkedValue.Trim
                        qp.MdxParameterCurrentValue = linkedValue
                        qp.CurrentCaption = linkedValue
                        qp.MdxParameterIsIncluded = True
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Hidden", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as ReplaceHiddenParams, but the value comes from the linked parameter's
    ''' Caption instead of a dataSource lookup. It can therefore run when no DocumentParameter list
    ''' is bound. A hidden parameter whose LinkedTo finds nothing is left unchanged.
    ''' </summary>
    Public Sub ReplaceHiddenParamsNoDataSource(ByVal m As QueryParameters)
        Try
            For Each qp As QueryParameter In m
                If qp.IsHidden Then
                    Dim linked As QueryParameter = m.Item(qp.LinkedTo)
                    If (linked IsNot Nothing) Then
                        Dim linkedValue As String = ""
                        linkedValue = linked.Caption
                        linkedValue = linkedValue.Trim
                        qp.MdxParameterCurrentValue = linkedValue
                        qp.CurrentCaption = linkedValue
                        qp.MdxParameterIsIncluded = True
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Hidden-NoDataSource", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region 'Public methods

#Region " Public properties"
    ''' <summary>
    ''' Returns an empty string, not Nothing, when there is no parameter collection or it has no
    ''' parent. Callers and the radio-button handler can therefore assign the result straight to the
    ''' editor.
    ''' </summary>
    Public ReadOnly Property DefaultMdx() As String
        Get
            If (mvarQueryParameters Is Nothing) Then Return ""
            If (mvarQueryParameters.Parent Is Nothing) Then
                Return ""
            Else
                Return mvarQueryParameters.Parent.DefaultMdxCommand
            End If
        End Get
    End Property

    ''' <summary>
    ''' Like DefaultMdx, but reads the parent's current MdxCommand. OK stores this value as the
    ''' parameterised command.
    ''' </summary>
    Public ReadOnly Property CurrentMdx() As String
        Get
            If (mvarQueryParameters Is Nothing) Then Return ""
            If (mvarQueryParameters.Parent Is Nothing) Then
                Return ""
            Else
                Return mvarQueryParameters.Parent.MdxCommand
            End If
        End Get
    End Property

    ''' <summary>
    ''' Maps the grid's selected row to a parameter. Row 0 is taken as the header, so grid row N
    ''' maps to parameter N-1. The mapping is trusted only when the grid has exactly one row more
    ''' than there are parameters. For example, with 3 parameters and 4 grid rows, row 2 gives item
    ''' 1; with 5 grid rows the result is Nothing.
    ''' </summary>
    Public ReadOnly Property QueryParameter() As QueryParameter
        Get
            If (grid.Row <= 0) Then
                'no selection, or first row already selected.
                Return Nothing
            End If
            If (mvarQueryParameters.Count = (grid.Rows.Count - 1)) Then
                'Parameters are displayed in correct sequence
                Return mvarQueryParameters.Item(grid.Row - 1)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Shadows the form caption so that Caption reads and writes the top panel's text instead of
    ''' the window title. ResetLocalization overwrites this text with the document name.
    ''' </summary>
    Public Shadows Property Caption() As String
        Get
            Return PanelTop.PanelText
        End Get
        Set(ByVal Value As String)
            PanelTop.PanelText = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the binder's current item cast to DocumentParameter, or Nothing when there is no
    ''' current item. An item of any other type would make the cast throw.
    ''' </summary>
    Public ReadOnly Property CurrentParameter() As DocumentParameter
        Get
            Dim p As DocumentParameter = Nothing
            If (Me.binder.Current IsNot Nothing) Then
                p = CType(Me.binder.Current, DocumentParameter)
            End If
            Return p
        End Get
    End Property

    ''' <summary>
    ''' Finds the query parameter by the bound parameter's name. Unlike the MDX properties, this one
    ''' does not check mvarQueryParameters for Nothing first.
    ''' </summary>
    Public ReadOnly Property CurrentQueryParameter() As QueryParameter
        Get
            Dim p As DocumentParameter = CurrentParameter
            Dim qp As QueryParameter = Nothing
            If (p IsNot Nothing) Then
                qp = mvarQueryParameters.Item(p.Name)
            End If
            Return qp
        End Get
    End Property
#End Region

#Region "Private methods"

#Region "Events of objects (@handles @withevents..."
    ''' <summary>
    ''' Handles both radio buttons, so it also runs when one of them is unchecked. Either way, the
    ''' button that is checked decides which MDX the editor loads.
    ''' </summary>
    Private Sub OnRBCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBDefaultMdx.CheckedChanged, RBCurrentMdx.CheckedChanged
        Dim smallFunctionHelper As Boolean = True
        If (smallFunctionHelper = RBDefaultMdx.Checked) Then
            Me.MdxQueryEditor.MdxCommand = DefaultMdx
        ElseIf (smallFunctionHelper = RBCurrentMdx.Checked) Then
            Me.MdxQueryEditor.MdxCommand = CurrentMdx
        End If
    End Sub

    Private Sub OnLabelChange(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChangeQueryParameter()
    End Sub

    ''' <summary>
    ''' Restores the selected parameter's default value into both the text box and the parameter,
    ''' then calls ResetCurrentMdx. It does nothing when no grid row maps to a parameter.
    ''' </summary>
    Private Sub OnLabelReset(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If (QueryParameter Is Nothing) Then Exit Sub
        Me.txtCurrentValue.Text = QueryParameter.MdxParameterDefaultValue
        QueryParameter.MdxParameterCurrentValue = QueryParameter.MdxParameterDefaultValue
        ResetCurrentMdx()
    End Sub

    ''' <summary>
    ''' Cancel only hides the form and clears the OK flag. Unlike OK, it neither closes the form nor
    ''' touches the parameters.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Only the hr-HR culture opens the Croatian help topic. Any other culture, or no culture,
    ''' opens the English one. Any error from the help call is ignored.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As EventArgs)
        Try
            If (My.Resources.CubePlayerLocalization.Culture IsNot Nothing) Then
                Dim captureLocalization As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString
                If (captureLocalization = "hr-HR") Then
                    HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.CP_Dialog_ReportParameters_attributes, LanguageEnum.HR)
                ElseIf (captureLocalization = "") Then
                    HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.CP_Dialog_ReportParameters_attributes, LanguageEnum.EngUs)
                Else
                    HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.CP_Dialog_ReportParameters_attributes, LanguageEnum.EngUs)
                End If
            Else
                HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.CP_Dialog_ReportParameters_attributes, LanguageEnum.EngUs)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns at once, leaving the dialog open, when there are no parameters. Each step has its
    ''' own Try, so a failure in one still lets the next run. Hidden parameters are filled before
    ''' the element finder is accepted and before CurrentMdx is copied to the parent.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)
        If (mvarQueryParameters Is Nothing) Then Exit Sub
        If (mvarQueryParameters.Count <= 0) Then Exit Sub
        Try
            ReplaceHiddenParams(mvarQueryParameters)
        Catch ex As Exception
            MessageBox.Show("Button OK, replace hidden", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Try
            If (elementFinder.Visible) Then
                ef_OnAccept()
            End If
        Catch ex As Exception
            MessageBox.Show("Button OK, ef_onAccept", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Assumes the collection has a parent; this line is outside any Try, so a missing parent
        ' throws here before the OK flag is set.
        mvarQueryParameters.Parent.ParemeterisedMdxCommand = CurrentMdx
        mvarDialogOk = True
        Try
            ' Every parameter is flagged executed before the grid is removed and the form is
            ' hidden and closed.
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
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter that finishes an autocomplete in the element finder must not also accept
                ' the dialog. Otherwise, Enter triggers OK only when the OK button is enabled.
                If (elementFinder.CriteriaFocused) Then
                    'Cancel Enter for last [Enter] on Autocomplete.
                    Exit Sub
                End If
                If (ButtonOk.Enabled) Then OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub
#End Region 'Events of objects (@handles @withevents...

    ''' <summary>
    ''' The document name shown in the top panel is the last backslash-separated segment of ItemFile
    ''' with the editor-cfg and dashboard-cfg extensions removed. For example, a path ending in
    ''' \Sales.editor-cfg gives Sales. Any exception ends the method silently, so the controls after
    ''' the failing line keep their old text.
    ''' </summary>
    Public Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        Dim qps As QueryParameters = mvarQueryParameters
        Try
            Dim OlapDocumentName As String = ""
            If (qps IsNot Nothing) Then
                If (qps.Parent IsNot Nothing) Then
                    If (qps.Parent.ItemFile IsNot Nothing) Then
                        OlapDocumentName = qps.Parent.ItemFile
                        Dim shortName As String() = Split(OlapDocumentName, "\")
                        If (shortName.Length > 0) Then
                            OlapDocumentName = shortName(shortName.Length - 1)
                            OlapDocumentName = Replace(OlapDocumentName, ".editor-cfg", "")
                            OlapDocumentName = Replace(OlapDocumentName, ".dashboard-cfg", "")
                        End If
                    End If
                End If
            End If
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SELECT_QUERY_PARAMETERS_TITLE
            PanelTop.Font = New System.Drawing.Font(PanelTop.Font.FontFamily.Name, 8.0!, System.Drawing.GraphicsUnit.Point)
            Dim panelFont As New Drawing.Font("Tahoma", 16)
            PanelTop.PanelFont = panelFont
            ' The panel text is yellow under the Black Office 2007 renderer and white under Silver
            ' or any other renderer.
            If (ToolStripManager.Renderer.[GetType]() Is GetType(Silver.Office2007Renderer)) Then
                PanelTop.PanelForeColor = Drawing.Color.White
            ElseIf (ToolStripManager.Renderer.[GetType]() Is GetType(Black.Office2007Renderer)) Then
                PanelTop.PanelForeColor = Drawing.Color.Yellow
                'Black
            Else
                'Blue
                PanelTop.PanelForeColor = Drawing.Color.White
            End If
            PanelTop.PanelText = " " & OlapDocumentName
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
            ' Passes the stored language on to the element finder so that it matches the rest of
            ' the dialog.
            Me.elementFinder.SelectedLanguage = mvarSelectedLanguage
        Catch ex As Exception

        End Try
    End Sub

    'Implements interface property mvarSelectedLanguage As LanguageEnum
    ' Default language is translated into Current Culture language.
    Public Property SelectedLanguage() As LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As LanguageEnum)
            ' Acts only when the language actually changes, so setting the same value again leaves
            ' mvarCulture as it is.
            If (mvarSelectedLanguage <> value) Then

                mvarSelectedLanguage = value

                If (mvarCulture Is Nothing) Then
                    'Set default language to CC, then set specific culture to Eng-Us
                    mvarCulture = CultureInfo.CurrentCulture
                    mvarCulture = CultureInfo.CreateSpecificCulture("")
                End If
                ' Maps each language to a specific culture; note that GR maps to de-DE. A language
                ' without a case here keeps the culture that was set earlier.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.EngUs
                        mvarCulture = CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.HR
                        mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.FR
                        mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.GR
                        mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.ES
                        mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Picks the editor by the substitution mode of the selected parameter. A mode not listed here,
    ''' or no selected parameter, leaves everything unchanged.
    ''' </summary>
    Private Sub ChangeQueryParameter()
        If (QueryParameter Is Nothing) Then Exit Sub

        Select Case QueryParameter.MdxParameterSubstitutionMode
            Case QueryParameterSubstitutionModeEnumeration.MdxParameterList
                ChangeQueryParameterList()
            Case QueryParameterSubstitutionModeEnumeration.MdxParameterStringMDX
                ChangeQueryParameterMDX()
            ' Behavior of Single and AllSingle substitution modes are same for Hidden and Visible parameters.
            Case QueryParameterSubstitutionModeEnumeration.MdxParameterSingle, _
                 QueryParameterSubstitutionModeEnumeration.MdxParameterAllSingle
                ChangeQueryParameterSingleALL()
        End Select
    End Sub
    ''' <summary>
    ''' The current text is kept as a fallback, so cancelling the popup writes the old value back.
    ''' The popup is closed, removed from the owned forms and disposed before the value is stored.
    ''' InitialiseCurrentMdx is called only after the parameter holds the new value.
    ''' </summary>
    Private Sub ChangeQueryParameterList()
        Dim tempString As String = txtCurrentValue.Text
        Dim dlg As New DialogPopupParamPredefinedList(QueryParameter)
        dlg.ImageList16 = Me.ImageList16
        dlg.ImageList16Olap = Me.ImageList16Olap
        dlg.InitialiseSubstitutionList()
        dlg.ShowDialog(Me)
        ' If dialog is OK, substitute txtCurrentValue with MdxCommand
        ' Note that InitialiseSubstitutionList, populates dlg.MdxCommand with selected values.
        If dlg.DialogOk = True Then
            tempString = dlg.MdxCommand
        End If
        dlg.Close()
        Me.RemoveOwnedForm(dlg)
        dlg.Dispose()
        dlg = Nothing

        QueryParameter.MdxParameterCurrentValue = tempString
        txtCurrentValue.Text = QueryParameter.MdxParameterCurrentValue
        InitialiseCurrentMdx(Nothing)
    End Sub
    ''' <summary>
    ''' Same flow as the list case, but the substitution list is built from MDX. The wait cursor
    ''' covers only that build, not the time the popup is shown.
    ''' </summary>
    Private Sub ChangeQueryParameterMDX()
        Dim tempSelectedMember As String = Nothing
        Dim tempString As String = txtCurrentValue.Text
        Dim dlg As New DialogPopupParamPredefinedList(QueryParameter)
        dlg.ImageList16 = Me.ImageList16
        dlg.ImageList16Olap = Me.ImageList16Olap
        Me.Cursor = Cursors.WaitCursor
        dlg.InitialiseSubstitutionMDX()
        Me.Cursor = Cursors.Default
        dlg.ShowDialog(Me)
        ' If dialog is OK, substitute txtCurrentValue with MdxCommand
        ' Note that InitialiseSubstitutionMDX, populates dlg.MdxCommand with selected values.
        If dlg.DialogOk = True Then
            tempString = dlg.MdxCommand
        End If
        dlg.Close()
        Me.RemoveOwnedForm(dlg)
        dlg.Dispose()
        dlg = Nothing

        QueryParameter.MdxParameterCurrentValue = tempString
        txtCurrentValue.Text = tempString
        InitialiseCurrentMdx(Nothing)
    End Sub

    ''' <summary>
    ''' Branches on item type. A measures dimension uses a list-view popup. A named-set element uses
    ''' GetAvailableMemberNames, where an empty result means no change. Any other type uses the
    ''' hierarchy-members popup. Whichever branch runs, the last line copies the parameter's value
    ''' back into the text box.
    ''' </summary>
    Private Sub ChangeQueryParameterSingleALL()
        Dim tempString As String
        If (QueryParameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterMeasuresDimension) Then
            Dim dlg As New DialogPopupParamListView(QueryParameter)
            dlg.ImageList16 = Me.ImageList16
            dlg.ImageList16Olap = Me.ImageList16Olap
            dlg.InitialiseControlState()
            dlg.ShowDialog(Me)
            If (dlg.DialogOk) Then
                QueryParameter.MdxParameterCurrentValue = dlg.MdxCommand
                InitialiseCurrentMdx(Nothing)
            Else
                QueryParameter.MdxParameterCurrentValue = txtCurrentValue.Text
                InitialiseCurrentMdx(Nothing)
            End If
            dlg.Close()
            Me.RemoveOwnedForm(dlg)
            dlg.Dispose()
            dlg = Nothing
        ElseIf (QueryParameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterNamedSetElement) Then
            tempString = GetAvailableMemberNames(QueryParameter)
            If (Not tempString = "") Then
                'Set new value
                QueryParameter.MdxParameterCurrentValue = tempString
            Else
                'No change in the value
                QueryParameter.MdxParameterCurrentValue = txtCurrentValue.Text
            End If
            InitialiseCurrentMdx(Nothing)
        Else
            tempString = txtCurrentValue.Text
            Dim dlg As New DialogPopupParamHeirarchyMembers(QueryParameter)
            dlg.ImageList16 = Me.ImageList16
            dlg.ImageList16Olap = Me.ImageList16Olap
            dlg.InitialiseControlState()
            dlg.ShowDialog(Me)
            If (dlg.DialogOk = True) Then
                'OK
                tempString = dlg.MdxCommand

                ' Calculated members from the popup are attached only when there is at least one.
                ' The parent is also flagged to check for them; an empty result leaves any earlier
                ' WithMembers in place.
                If (dlg.WithMembers IsNot Nothing AndAlso dlg.WithMembers.Count > 0) Then
                    QueryParameter.Parent.CheckParamWithMembers = True
                    QueryParameter.WithMembers = dlg.WithMembers
                End If

            End If

            QueryParameter.MdxParameterCurrentValue = tempString
            InitialiseCurrentMdx(Nothing)

            dlg.Close()
            Me.RemoveOwnedForm(dlg)
            dlg.Dispose()
            dlg = Nothing
        End If

        txtCurrentValue.Text = QueryParameter.MdxParameterCurrentValue
    End Sub


#Region " Private methods"
#Region " Icons on buttons"
    ''' <summary>
    ''' Any failure, such as a missing image index, is swallowed, and the buttons keep their
    ''' previous images.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = ImageList16.Images.Item(167)
            Me.ButtonOk.Image = ImageList16.Images.Item(168)
            Me.ButtonCancel.Image = ImageList16.Images.Item(169)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception
        End Try
    End Sub
#End Region
    Public Property SelectedPName() As String
        Get
            Return selectedParamName
        End Get
        Set(ByVal value As String)
            selectedParamName = value
        End Set
    End Property

    ''' <summary>
    ''' Finds the position of the last DocumentParameter named pname and selects grid row
    ''' position+1, skipping the header row as the QueryParameter property does. For example, a
    ''' match at index 2 selects row 3. Without a match, the selection does not change.
    ''' </summary>
    Public Sub SetSelectedParam(ByVal pname As String)
        Dim r As Integer = -1
        Dim c As Integer = 0
        For Each dp As DocumentParameter In dataSource
            If dp.Name = pname Then r = c
            c += 1
        Next
        If r > -1 Then grid.Select(r + 1, 0)
    End Sub

    ''' <summary>
    ''' Builds a display text from GetCaptions. Nothing gives the no-connection message. A list of 1
    ''' gives its item's text; more than 4 gives a summary, so 6 items give the first item followed
    ''' by " and 5 more elements". A list of 2 to 4 gives the IBaseOlapElement captions joined by
    ''' CRLF. An empty list gives an empty string. Any other object gives its ToString.
    ''' </summary>
    Public Function GetStringCaption(ByVal qp As QueryParameter) As String
        Dim c1 As Object = GetCaptions(qp)
        If (c1 Is Nothing) Then
            Return ErrorMessage_NoConnectionForGetCaption
        End If

        If (TypeOf c1 Is IList) Then
            Dim cList As IList = CType(c1, IList)
            Dim stmp As String = ""
            Dim icnt As Integer = 0
            If (cList.Count = 1) Then
                stmp = cList.Item(0).ToString
            ElseIf (cList.Count > 4) Then
                stmp = CStr(cList.Item(0).ToString) + " and " & (cList.Count - 1).ToString & " more elements"
            Else
                For Each element As Object In cList
                    Dim be As IBaseOlapElement = CType(element, IBaseOlapElement)
                    stmp = stmp + be.Caption
                    ' The separator is added after every caption except the last, so the text
                    ' never ends with a line break.
                    If (icnt < cList.Count - 1) Then stmp = stmp + Chr(13) & Chr(10)
                    icnt += 1
                Next
            End If
            Return stmp
        Else
            Dim stmp As String = c1.ToString
            c1 = Nothing
            Return stmp
        End If
    End Function
#End Region
#End Region

End Class
