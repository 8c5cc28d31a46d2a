' Shows a dialog that lists the query parameters passed in, lets the user tick which ones are
' included, shows the selected one's properties, and lets the user change or reset its current
' value through popup dialogs. Grid data row r always stands for entry r - 1 of
' mvarQueryParameters. The QueryParameter property resolves the selected row to that entry, and
' every handler then reads and changes that entry in place. The constructor must set the language
' before InitialiseControlState, because that method pushes the chosen culture into the resources,
' localizes the labels and builds the grid. On OK, InitialiseCurrentMdx rewrites the
' ParemeterisedMdxCommand of each linked parameter's Parent by substituting current values; Reset
' rebuilds those commands through ResetCurrentMdx.
Imports GarroTix.Connectors.MSOlap80.Constants
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

''' <summary>
''' The form works on the caller's parameter objects directly. Ticking a row, changing a value or
''' resetting it writes straight into the QueryParameter items of the list that was passed in, so
''' those changes stay on the objects even when the dialog is cancelled.
''' </summary>
Public Class DialogSelectLinkedParameters
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Grid column indices: 0 is the fixed row-number column, 1 the parameter name and 2 the
    ''' Enabled checkbox. CheckValues and the MouseUp handler use the literal 2 for the checkbox
    ''' column, so a layout change must update those places too.
    ''' </summary>
    Private Const FIELD_NUMBER = 0
    Private Const FIELD_DISPLAY = 1
    Private Const FIELD_CHECKED = 2
    ''' <summary>
    ''' Holds the list reference given to the constructor. Its item order fixes the grid row order:
    ''' item i is shown on grid row i + 1, below the header row.
    ''' </summary>
    Private mvarQueryParameters As ArrayList
    Private mvarMouseRow As Integer
    Private mvarMouseCol As Integer
    ''' <summary>
    ''' Starts as English. Because the SelectedLanguage setter acts only on a change, constructing
    ''' with English leaves mvarCulture as Nothing until InitialiseControlState fills it.
    ''' </summary>
    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.English
    ''' <summary>
    ''' Culture picked by the SelectedLanguage setter. It only takes effect when
    ''' InitialiseControlState copies it into the resource culture.
    ''' </summary>
    Private mvarCulture As System.Globalization.CultureInfo

    ' You could put this in a base form for all
    ' your forms in this project. The form also has to
    ' implement ILocalization to make this work.
#Region "Localization"

    ''' <summary>
    ''' The steps run in a fixed order. Controls are created first because every later step touches
    ''' them. The list is stored before InitialiseControlState reads it, and the language is set
    ''' before that call so the resources are read in the chosen culture. KeyPreview lets
    ''' OnFormKeyDown see Enter, Escape and F1 before the focused child control does.
    ''' </summary>
    Public Sub New(ByVal MyQueryParameters As ArrayList, Optional ByVal MySelectedLanguage As LanguageEnum = LanguageEnum.English)
        MyBase.New()
        InitializeComponent()
        mvarQueryParameters = MyQueryParameters
        SelectedLanguage = MySelectedLanguage
        Call InitialiseControlState()
        Me.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Applies the culture and localizes the texts. It then defines four cell styles and rebuilds
    ''' the grid as one header row plus one row per parameter. Finally it selects the first data row
    ''' and shows that row's details.
    ''' </summary>
    Private Sub InitialiseControlState()
        ' Fallback for the English case, where the SelectedLanguage setter body never ran; the
        ' second assignment replaces the first.
        If mvarCulture Is Nothing Then
            mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
        End If

        ' Every resource string read afterwards, including all of those in ResetLocalization,
        ' comes from this culture, so it has to be set before that call.
        My.Resources.CubePlayerLocalization.Culture = mvarCulture

        ResetLocalization()

        ' Define cell style for the fixed row and column
        Dim fixstyleRow As CellStyle = C1FlexSubstitutionList.Styles.Add("FixedRow")
        ' The four styles share the grid font and text colour and differ in background, alignment
        ' and, for the checkbox style, data type.
        fixstyleRow.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        fixstyleRow.BackColor = SystemColors.ControlLight
        fixstyleRow.ForeColor = SystemColors.ControlText
        fixstyleRow.TextAlign = TextAlignEnum.CenterCenter

        ' Define cell style for the fixed column
        Dim fixstyleCol As CellStyle = C1FlexSubstitutionList.Styles.Add("FixedCol")
        fixstyleCol.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        fixstyleCol.BackColor = SystemColors.ControlLight
        fixstyleCol.ForeColor = SystemColors.ControlText
        fixstyleCol.TextAlign = TextAlignEnum.LeftCenter

        ' Define cell style to display the Name measures
        Dim stylemeasure As CellStyle = C1FlexSubstitutionList.Styles.Add("MeasureCol")
        stylemeasure.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        stylemeasure.BackColor = SystemColors.HighlightText
        stylemeasure.ForeColor = SystemColors.ControlText
        stylemeasure.TextAlign = TextAlignEnum.LeftCenter

        ' Define cell to show checkbox
        Dim styleCheckBox As CellStyle = C1FlexSubstitutionList.Styles.Add("BooleanCol")
        styleCheckBox.Font = New Font(C1FlexSubstitutionList.Font, FontStyle.Regular)
        styleCheckBox.BackColor = SystemColors.HighlightText
        styleCheckBox.ForeColor = SystemColors.ControlText
        ' A Boolean data type makes the grid draw the Enabled cells as checkboxes. That is why
        ' column 2 holds True/False values and is read back with CType to Boolean.
        styleCheckBox.DataType = Type.GetType("System.Boolean")
        styleCheckBox.ImageAlign = ImageAlignEnum.CenterCenter

        ' With no list, or an empty one, the grid keeps its designer layout and CheckValues is not
        ' run here, so the detail boxes keep their designer state.
        If mvarQueryParameters Is Nothing Then Exit Sub
        If mvarQueryParameters.Count <= 0 Then Exit Sub

        With C1FlexSubstitutionList
            ' Start with no columns, One Fixed Row and One Fixed Column
            .BeginUpdate()
            ' Shrinking rows and columns to zero before setting the final counts discards whatever
            ' the grid held, so the rows added below are the only data rows.
            .Rows.Count = 0
            .Rows.Fixed = 0
            .Cols.Count = 0
            .Cols.Fixed = 0
            .Clear()
            .Styles.Clear()
            ' The empty area below the last row gets the same colour as the header cells.
            .Styles.EmptyArea.BackColor = SystemColors.ControlLight

            ' Final shape: one fixed header row and three columns, of which only column 0 is
            ' fixed. Data rows are appended one at a time in the loop below.
            .Rows.Count = 1
            .Cols.Count = 3
            .Rows.Fixed = 1
            .Cols.Fixed = 1

            ' Define the width of both fixed columns and definition row
            .Cols(0).Width = 30
            ' Widths in pixels; the name column takes most of the grid width.
            .Cols(1).Width = 450
            .Cols(2).Width = 50

            ' Use the style to decorated the fixed row and column
            .Rows(0).Style = fixstyleRow
            .Cols(0).Style = fixstyleCol
            ' Cell (0,0) belongs to both the fixed row and the fixed column. Setting it explicitly
            ' gives it the column style instead of the row style.
            .SetCellStyle(0, 0, fixstyleCol)

            ' Initialises the style of each columns to keep consistency
            .Cols(1).Style = stylemeasure
            .Cols(2).Style = styleCheckBox

            ' Initialise the column name
            .Item(0, 0) = "No"
            .Item(0, 1) = "Parameter Name"
            .Item(0, 2) = "Enabled"

            Dim oParameter As Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter
            ' Each parameter is un-ticked before its row is added, so every opening of the dialog
            ' starts with nothing included. Only rows the user ticks then pass the filter in
            ' InitialiseCurrentMdx. Each row number equals the row index: with three parameters
            ' the rows are 1, 2 and 3 and hold list items 0, 1 and 2.
            For Each oParameter In mvarQueryParameters
                oParameter.MdxParameterIsIncluded = False
                .Rows.Count = .Rows.Count + 1
                .Item(.Rows.Count - 1, FIELD_NUMBER) = .Rows.Count - 1
                .Item(.Rows.Count - 1, FIELD_DISPLAY) = oParameter.MdxParameterName
                .Item(.Rows.Count - 1, FIELD_CHECKED) = oParameter.MdxParameterIsIncluded
            Next
            ' Selecting row 1 lets the check below load the first parameter's details. Because
            ' that parameter was just un-ticked, CheckValues leaves both group boxes disabled.
            .Row = 1
            .Refresh()
            .EndUpdate()
        End With

        If C1FlexSubstitutionList.Row = 1 Then
            Call CheckValues()
        End If
    End Sub

    ''' <summary>
    ''' Runs on OK. Only parameters that are ticked, have a Parent, and have a current value
    ''' different from their default take part. The first loop resets every affected target command
    ''' to its MdxCommand and passes WithMembers on; the second loop then applies the substitutions.
    ''' Keeping the passes apart lets several source parameters write into the same Parent without a
    ''' later reset wiping out an earlier substitution.
    ''' </summary>
    Private Sub InitialiseCurrentMdx()
        If mvarQueryParameters Is Nothing Then Exit Sub
        If mvarQueryParameters.Count <= 0 Then Exit Sub

        Dim oParameter As Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter
        Dim oLinkedParameter As Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter
        Dim oLinkedEnumerator As IEnumerator

        For Each oParameter In mvarQueryParameters
            If Not oParameter.MdxParameterDefaultValue.Equals(oParameter.MdxParameterCurrentValue) AndAlso _
                    oParameter.MdxParameterIsIncluded AndAlso Not (oParameter.Parent Is Nothing) Then
                If Not oParameter.LinkedParameters Is Nothing AndAlso oParameter.LinkedParameters.Count > 0 Then
                    oLinkedEnumerator = oParameter.LinkedParameters.GetEnumerator()
                    While oLinkedEnumerator.MoveNext()
                        ' The exact type comparison skips any linked entry whose runtime type is
                        ' not QueryParameter itself, including subclasses.
                        If oLinkedEnumerator.Current.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter) Then
                            oLinkedParameter = CType(oLinkedEnumerator.Current, Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)
                            If Not (oLinkedParameter.Parent Is Nothing) Then
                                ' Starting each target from its MdxCommand means substitutions
                                ' from an earlier OK do not pile up on top of each other.
                                oLinkedParameter.Parent.ParemeterisedMdxCommand = oLinkedParameter.Parent.MdxCommand
                                If Not oParameter.WithMembers Is Nothing AndAlso oParameter.WithMembers.Count > 0 Then
                                    oLinkedParameter.Parent.CheckParamWithMembers = True
                                    If oLinkedParameter.Parent.QueryParameters.Count > 0 Then
                                        Dim oOtherParameter As Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter = Nothing
                                        ' The target is looked up in its Parent's QueryParameters
                                        ' by the linked parameter's name and receives the source's
                                        ' WithMembers. When the lookup yields Nothing, nothing is
                                        ' copied.
                                        oOtherParameter = oLinkedParameter.Parent.QueryParameters(oLinkedParameter.MdxParameterName)
                                        If Not oOtherParameter Is Nothing Then oOtherParameter.WithMembers = oParameter.WithMembers
                                    End If
                                End If
                            End If
                        End If
                    End While
                End If
            End If
        Next

        ' Second pass, same filter as the first: substitute the source's current value into every
        ' linked Parent's freshly reset command.
        For Each oParameter In mvarQueryParameters
            If Not oParameter.MdxParameterDefaultValue.Equals(oParameter.MdxParameterCurrentValue) AndAlso _
                    oParameter.MdxParameterIsIncluded AndAlso Not (oParameter.Parent Is Nothing) Then
                If Not oParameter.LinkedParameters Is Nothing Then
                    If oParameter.LinkedParameters.Count > 0 Then
                        oLinkedEnumerator = oParameter.LinkedParameters.GetEnumerator()
                        While oLinkedEnumerator.MoveNext()
                            If oLinkedEnumerator.Current.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter) Then
                                oLinkedParameter = CType(oLinkedEnumerator.Current, Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)
                                If Not (oLinkedParameter.Parent Is Nothing) Then
                                    ' Finds the position of the Nth occurrence of the linked
                                    ' parameter's default text, where N is
                                    ' MdxParameterStartPosition. Both strings are upper-cased, so
                                    ' the match ignores case, and InStr positions start at 1.
                                    ' Example: for command "SELECT [A] ON 0 FROM [A]", default
                                    ' "[A]" and N = 2, the loop finds 8 and then 22, so
                                    ' li_at_instance = 22. If N is 0 or larger than the number of
                                    ' occurrences, li_at_instance stays 0 and nothing is
                                    ' substituted.
                                    Dim ls_com_search As String = oLinkedParameter.MdxParameterDefaultValue.ToUpper
                                    Dim li_previous As Integer = 0
                                    Dim li_instance As Integer = 0
                                    Dim li_at_instance As Integer = 0
                                    Do While True
                                        ' Searching again from one character after the previous
                                        ' hit means overlapping occurrences are counted as well.
                                        li_previous = InStr(li_previous + 1, oLinkedParameter.Parent.ParemeterisedMdxCommand.ToUpper(), ls_com_search)
                                        If li_previous > 0 Then
                                            li_instance += 1
                                            If oLinkedParameter.MdxParameterStartPosition = li_instance Then
                                                li_at_instance = li_previous
                                                Exit Do
                                            End If
                                        Else
                                            Exit Do
                                        End If
                                    Loop
                                    ' The length of the unmodified default text is the span cut
                                    ' out by the positional replacement.
                                    Dim li_length As Integer = Len(oLinkedParameter.MdxParameterDefaultValue)
                                    If li_at_instance > 0 Then
                                        ' Substitution happens only when the Nth occurrence was
                                        ' found, even in ReplaceAllInstances mode. Substitution
                                        ' modes not listed leave the command unchanged.
                                        Select Case oLinkedParameter.MdxParameterSubstitutionMode
                                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.ReplaceCurrentInstance, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.SelectFromListofValues, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.SelectFromMeasuresPredefinedList
                                                ' Rebuilds the command as the text before the match,
                                                ' then the current value, then the text after the
                                                ' match. Continuing the example with current value
                                                ' "[B]": Left(cmd, 21) & "[B]" & Mid(cmd, 25) gives
                                                ' "SELECT [A] ON 0 FROM [B]". A Mid start past the
                                                ' end contributes no characters.
                                                ls_com_search = ""
                                                ls_com_search = ls_com_search & Microsoft.VisualBasic.Left(oLinkedParameter.Parent.ParemeterisedMdxCommand, li_at_instance - 1)
                                                ls_com_search = ls_com_search & oParameter.MdxParameterCurrentValue
                                                ls_com_search = ls_com_search & Microsoft.VisualBasic.Mid(oLinkedParameter.Parent.ParemeterisedMdxCommand, li_at_instance + li_length)
                                                oLinkedParameter.Parent.ParemeterisedMdxCommand = ls_com_search
                                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.ReplaceAllInstances
                                                ' Replace is called with its default binary
                                                ' comparison, so it only rewrites occurrences whose
                                                ' case matches the default text exactly, even though
                                                ' the occurrence search above ignored case.
                                                oLinkedParameter.Parent.ParemeterisedMdxCommand = Replace(oLinkedParameter.Parent.ParemeterisedMdxCommand, oLinkedParameter.MdxParameterDefaultValue, oParameter.MdxParameterCurrentValue)
                                        End Select
                                    End If
                                End If
                            End If
                        End While
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs after Reset and uses the same two passes as InitialiseCurrentMdx, but without the
    ''' ticked-and-changed filter. Every parameter with a Parent and linked parameters takes part.
    ''' Targets are rebuilt from MdxCommand with every parameter's current value applied; one whose
    ''' current value equals its default just substitutes the default for itself.
    ''' </summary>
    Private Sub ResetCurrentMdx()
        If mvarQueryParameters Is Nothing Then Exit Sub
        If mvarQueryParameters.Count <= 0 Then Exit Sub

        Dim oParameter As Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter
        Dim oLinkedParameter As Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter
        Dim oLinkedEnumerator As IEnumerator

        For Each oParameter In mvarQueryParameters
            ' Only the Parent and linked-list checks apply here; ticks and changed values are not
            ' tested.
            If Not (oParameter.Parent Is Nothing) AndAlso Not oParameter.LinkedParameters Is Nothing AndAlso oParameter.LinkedParameters.Count > 0 Then
                oLinkedEnumerator = oParameter.LinkedParameters.GetEnumerator()
                While oLinkedEnumerator.MoveNext()
                    If oLinkedEnumerator.Current.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter) Then
                        oLinkedParameter = CType(oLinkedEnumerator.Current, Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)
                        If Not (oLinkedParameter.Parent Is Nothing) Then
                            ' Resetting to MdxCommand first discards all earlier substitutions,
                            ' including those applied on a previous OK.
                            oLinkedParameter.Parent.ParemeterisedMdxCommand = oLinkedParameter.Parent.MdxCommand
                            If Not oParameter.WithMembers Is Nothing AndAlso oParameter.WithMembers.Count > 0 Then
                                oLinkedParameter.Parent.CheckParamWithMembers = True
                                If oLinkedParameter.Parent.QueryParameters.Count > 0 Then
                                    Dim oOtherParameter As Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter = Nothing
                                    oOtherParameter = oLinkedParameter.Parent.QueryParameters(oLinkedParameter.MdxParameterName)
                                    If Not oOtherParameter Is Nothing Then oOtherParameter.WithMembers = oParameter.WithMembers
                                End If
                            End If
                        End If
                    End If
                End While
            End If
        Next

        ' Second pass: the same positional or all-instances substitution as in
        ' InitialiseCurrentMdx, whose comments trace a worked example.
        For Each oParameter In mvarQueryParameters
            If Not (oParameter.Parent Is Nothing) AndAlso Not oParameter.LinkedParameters Is Nothing AndAlso _
                    oParameter.LinkedParameters.Count > 0 Then
                oLinkedEnumerator = oParameter.LinkedParameters.GetEnumerator()
                While oLinkedEnumerator.MoveNext()
                    If oLinkedEnumerator.Current.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter) Then
                        oLinkedParameter = CType(oLinkedEnumerator.Current, Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)
                        If Not (oLinkedParameter.Parent Is Nothing) Then
                            Dim ls_com_search As String = oLinkedParameter.MdxParameterDefaultValue.ToUpper
                            Dim li_previous As Integer = 0
                            Dim li_instance As Integer = 0
                            Dim li_at_instance As Integer = 0
                            Do While True
                                li_previous = InStr(li_previous + 1, oLinkedParameter.Parent.ParemeterisedMdxCommand.ToUpper(), ls_com_search)
                                If li_previous > 0 Then
                                    li_instance += 1
                                    If oLinkedParameter.MdxParameterStartPosition = li_instance Then
                                        li_at_instance = li_previous
                                        Exit Do
                                    End If
                                Else
                                    Exit Do
                                End If
                            Loop
                            Dim li_length As Integer = Len(oLinkedParameter.MdxParameterDefaultValue)
                            If li_at_instance > 0 Then
                                Select Case oLinkedParameter.MdxParameterSubstitutionMode
                                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.ReplaceCurrentInstance, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.SelectFromListofValues, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.SelectFromMeasuresPredefinedList
                                        ls_com_search = ""
                                        ls_com_search = ls_com_search & Microsoft.VisualBasic.Left(oLinkedParameter.Parent.ParemeterisedMdxCommand, li_at_instance - 1)
                                        ls_com_search = ls_com_search & oParameter.MdxParameterCurrentValue
                                        ls_com_search = ls_com_search & Microsoft.VisualBasic.Mid(oLinkedParameter.Parent.ParemeterisedMdxCommand, li_at_instance + li_length)
                                        oLinkedParameter.Parent.ParemeterisedMdxCommand = ls_com_search
                                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.ReplaceAllInstances
                                        oLinkedParameter.Parent.ParemeterisedMdxCommand = Replace(oLinkedParameter.Parent.ParemeterisedMdxCommand, oLinkedParameter.MdxParameterDefaultValue, oParameter.MdxParameterCurrentValue)
                                End Select
                            End If
                        End If
                    End If
                End While
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the detail boxes from the selected parameter, mapping each enumeration value to a
    ''' fixed English label rather than a localized resource. A value that matches no Case leaves
    ''' that box with its previous text, which may belong to the previously selected parameter. With
    ''' no selection, nothing is touched.
    ''' </summary>
    Private Sub InitialiseSelectedItem()
        If Not (QueryParameter Is Nothing) Then

            ' Handle the text boxes and labels when the form is first opened.
            txtDescription.Text = QueryParameter.MdxParameterDescription
            Select Case QueryParameter.MdxParameterSubstitutionMode
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.ReplaceCurrentInstance
                    txtSubstitutionMode.Text = "Replace this instance only"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.ReplaceAllInstances
                    txtSubstitutionMode.Text = "Replace all instances"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.SelectFromListofValues
                    txtSubstitutionMode.Text = "Select from the predefined list"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.SelectFromMeasuresPredefinedList
                    txtSubstitutionMode.Text = "Build the list from the MDX query"
            End Select
            Select Case QueryParameter.MdxParameterType
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterTypeEnumeration.Double
                    txtDataType.Text = "Real number"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterTypeEnumeration.Logical
                    txtDataType.Text = "Logical operator"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterTypeEnumeration.Long
                    txtDataType.Text = "Integer or long number"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterTypeEnumeration.String
                    txtDataType.Text = "String expression"
            End Select
            Select Case QueryParameter.MdxParameterItemType
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.ChildMemberUniqueName
                    txtItemType.Text = "Child member unique name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.CubeName
                    txtItemType.Text = "OLAP cube name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.DatabaseName
                    txtItemType.Text = "OLAP database name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.DimensionUniqueName
                    txtItemType.Text = "Dimension unique name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.FunctionName
                    txtItemType.Text = "Function name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.HierarchyUniqueName
                    txtItemType.Text = "Hierarchy unique name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.LevelUniqueName
                    txtItemType.Text = "Level unique name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MeasureUniqueName
                    txtItemType.Text = "Measure unique name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MemberPropertyUniqueName
                    txtItemType.Text = "Member property unique name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MemberPropertyDisplayName
                    txtItemType.Text = "Member property display name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MemberUniqueName
                    txtItemType.Text = "Member unique name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.ServerName
                    txtItemType.Text = "OLAP server name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.ServerDefinedSetUniqueName
                    txtItemType.Text = "Server-defined set unique name"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.StringExpression
                    txtItemType.Text = "String expression"
            End Select
            txtDefaultValue.Text = QueryParameter.MdxParameterDefaultValue
            txtCurrentValue.Text = QueryParameter.MdxParameterCurrentValue
        End If
    End Sub

    ''' <summary>
    ''' Keeps the selected row's tick and the parameter's MdxParameterIsIncluded in step. It enables
    ''' the detail and More group boxes only for a ticked row, so an un-ticked parameter cannot be
    ''' changed or reset through them. It then refreshes the detail boxes.
    ''' </summary>
    Private Sub CheckValues()
        Dim lb_checked As Boolean
        If C1FlexSubstitutionList.Row <= 0 Then
            GBSelectedParameter.Text = "Selected Parameter : "
            ' lb_checked still holds its default False here, so with the header or no row selected
            ' both group boxes are disabled.
            GBSelectedParameter.Enabled = lb_checked
            GroupBoxMore.Enabled = lb_checked
        Else
            ' The grid cell is the source of truth: whatever column 2 shows is copied onto the
            ' parameter below.
            lb_checked = CType(C1FlexSubstitutionList.Item(C1FlexSubstitutionList.Row, 2), Boolean)
            If Not (QueryParameter Is Nothing) Then
                QueryParameter.MdxParameterIsIncluded = lb_checked
                GBSelectedParameter.Text = "Selected Measure : " & QueryParameter.MdxParameterName
            End If
            GBSelectedParameter.Enabled = lb_checked
            GroupBoxMore.Enabled = lb_checked
            InitialiseSelectedItem()
        End If
    End Sub

    ''' <summary>
    ''' Maps the selected grid row to list item row - 1; with three parameters the grid has four
    ''' rows, and row 2 gives item 1. It returns Nothing for the header row, for a row count that no
    ''' longer matches the list, and for any exception. Callers use Nothing as their "no selection"
    ''' test.
    ''' </summary>
    Public ReadOnly Property QueryParameter() As Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter
        Get
            Try
                If C1FlexSubstitutionList.Row <= 0 Then
                    Return Nothing
                ElseIf (mvarQueryParameters.Count = C1FlexSubstitutionList.Rows.Count - 1) Then
                    Return mvarQueryParameters(C1FlexSubstitutionList.Row - 1)
                Else
                    Return Nothing
                End If
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the same PanelTop text that ResetLocalization sets, so a caption set after
    ''' construction replaces the localized title.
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
    ''' The cell under the pointer is captured first. The first CheckValues stores the tick of the
    ''' grid's current row before any toggle, and clicks on the header row or the row-number column
    ''' stop there. A click in the Enabled column selects that cell and flips its tick. The second
    ''' CheckValues then copies the new value onto the parameter and updates the group boxes. Clicks
    ''' in the name column only select the row.
    ''' </summary>
    Private Sub C1FlexSubstitutionList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles C1FlexSubstitutionList.MouseUp
        Dim li_row As Integer = C1FlexSubstitutionList.MouseRow
        Dim li_col As Integer = C1FlexSubstitutionList.MouseCol
        Call CheckValues()
        If li_row <= 0 Then Exit Sub
        If li_col <= 0 Then Exit Sub
        If li_col = 2 Then
            C1FlexSubstitutionList.Select(li_row, li_col)
            Dim lb_checked As Boolean = CType(C1FlexSubstitutionList.Item(li_row, 2), Boolean)
            C1FlexSubstitutionList.Item(li_row, 2) = Not lb_checked
        End If
        Call CheckValues()
    End Sub

#End Region

    Private Sub OnLabelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelChange.Click
        Call ChangeQueryParameter()
    End Sub

    ''' <summary>
    ''' Puts the selected parameter back to its default, both in the text box and on the object,
    ''' then rebuilds the linked commands from their MdxCommand with the current values of all
    ''' parameters.
    ''' </summary>
    Private Sub OnLabelReset(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelReset.Click
        If QueryParameter Is Nothing Then Exit Sub
        txtCurrentValue.Text = QueryParameter.MdxParameterDefaultValue
        QueryParameter.MdxParameterCurrentValue = QueryParameter.MdxParameterDefaultValue
        Call ResetCurrentMdx()
    End Sub

    ''' <summary>
    ''' Shows or hides the More group box and switches the form between two fixed heights so the box
    ''' has room when shown.
    ''' </summary>
    Private Sub LabelMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelMore.Click
        Select Case GroupBoxMore.Visible
            Case False
                GroupBoxMore.Visible = True
                Me.Height = 520
            Case True
                GroupBoxMore.Visible = False
                Me.Height = 422
        End Select
    End Sub

    ''' <summary>
    ''' Hides instead of closing, which ends ShowDialog for the caller while the form stays usable.
    ''' No linked command is rewritten, but ticks and values already written to the parameters
    ''' remain.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Picks the help language from the resource culture name: "hr-HR" gives Croatian help, and
    ''' every other case, including no culture set, gives English. Any error raised while showing
    ''' help is ignored.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        Try
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    Case "hr-HR"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.DlgLinkedParameters, LanguageEnum.Croatian)
                        Exit Sub
                    Case ""
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.DlgLinkedParameters, LanguageEnum.English)
                        Exit Sub
                End Select
            End If
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.DlgLinkedParameters, LanguageEnum.English)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Substitutions are applied before the flag is set and the form is hidden, so the linked
    ''' commands are already rewritten when ShowDialog returns to the caller.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        Call InitialiseCurrentMdx()
        mvarDialogOk = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Called from InitialiseControlState after the resource culture is set. Any exception silently
    ''' stops the remaining assignments, leaving those controls with their designer text.
    ''' </summary>
    Public Sub ResetLocalization() Implements Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SELECT_LINKED_PARAMETERS_CAPTION

            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_SELECT_LINKED_PARAMETERS_TITLE
            LabelChange.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHANGE
            LabelCurrentValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_CURRENT_VALUE
            LabelDefaultValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_DEFAULT_VALUE
            LabelDescription.Text = My.Resources.CubePlayerLocalization.ELEMENT_DESCRIPTION
            LabelItemType.Text = My.Resources.CubePlayerLocalization.ELEMENT_ITEM_TYPE
            LabelParameterDataType.Text = My.Resources.CubePlayerLocalization.ELEMENT_DATATYPE
            LabelParameters.Text = My.Resources.CubePlayerLocalization.TAB_PARAMETERS
            LabelReset.Text = My.Resources.CubePlayerLocalization.ELEMENT_RESET
            LabelSubstitutionMode.Text = My.Resources.CubePlayerLocalization.ELEMENT_SUBSTITUTION

            GBSelectedParameter.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_PARAMETER

            'PanelBottom
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The setter only records the language and picks a matching culture. It neither applies that
    ''' culture to the resources nor calls ResetLocalization, so changing it after construction does
    ''' not retranslate the open form.
    ''' </summary>
    Public Property SelectedLanguage() As Connectors.MSOlap80.Constants.LanguageEnum Implements Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return Me.mvarSelectedLanguage
        End Get
        Set(ByVal value As Connectors.MSOlap80.Constants.LanguageEnum)
            If Not Me.mvarSelectedLanguage = value Then
                Me.mvarSelectedLanguage = value
                ' Gives mvarCulture a value before the Select, so a language with no matching Case
                ' still leaves a culture set.
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If

                Select Case Me.mvarSelectedLanguage
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.French
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.German
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Spanish
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works because KeyPreview is set in the constructor, so these keys reach the form even while
    ''' the grid or a text box has focus. Enter runs the same path as OK, Escape the same as Cancel,
    ''' and F1 opens help.
    ''' </summary>
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

#Region "Change list dialog"

    ''' <summary>
    ''' Chooses the editor by substitution mode. Both list modes use DialogPopupParamPredefinedList,
    ''' prepared differently. The two replace modes go on to a choice by item type. Any other mode,
    ''' or no selection, does nothing.
    ''' </summary>
    Private Sub ChangeQueryParameter()
        If QueryParameter Is Nothing Then Exit Sub
        Select Case QueryParameter.MdxParameterSubstitutionMode
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.SelectFromListofValues
                ChangeQueryParameterList()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.SelectFromMeasuresPredefinedList
                ChangeQueryParameterMDX()
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.ReplaceAllInstances, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterSubstitutionModeEnumeration.ReplaceCurrentInstance
                ChangeQueryParameterSingleALL()
        End Select
    End Sub

    Private Sub ChangeQueryParameterList()

        ' Places the popup just below the current-value box. That box sits inside
        ' GBSelectedParameter, so its position is offset by the group box's before conversion to
        ' screen coordinates. Example: a group box at (10, 100) and a box with Left 120 and Bottom
        ' 60 give client point (130, 160).
        Dim lp_startFrom As Point = New Point(GBSelectedParameter.Left + txtCurrentValue.Left, GBSelectedParameter.Top + txtCurrentValue.Bottom)
        Dim lp_newStart As Point = Me.PointToScreen(lp_startFrom)

        Dim MyDialog As DialogPopupParamPredefinedList = New DialogPopupParamPredefinedList(QueryParameter)
        MyDialog.StartPosition = FormStartPosition.Manual
        MyDialog.Location = lp_newStart
        MyDialog.ImageList16 = ImageList16
        MyDialog.ImageList16Olap = ImageList16Olap
        ' This list preparation is the only difference from ChangeQueryParameterMDX, which calls
        ' InitialiseSubstitutionMDX instead.
        MyDialog.InitialiseSubstitutionList()
        MyDialog.ShowDialog(Me)

        ' When accepted, the popup's MdxCommand becomes the current value. Otherwise the text box
        ' value is written back, so the parameter matches what the dialog shows.
        If MyDialog.DialogOk Then
            QueryParameter.MdxParameterCurrentValue = MyDialog.MdxCommand
            txtCurrentValue.Text = QueryParameter.MdxParameterCurrentValue
        Else
            QueryParameter.MdxParameterCurrentValue = txtCurrentValue.Text
        End If
        ' The popup is closed, detached from its owner and disposed each time; every click on
        ' Change creates a new one.
        MyDialog.Close()
        Me.RemoveOwnedForm(MyDialog)
        MyDialog.Dispose() : MyDialog = Nothing
    End Sub

    Private Sub ChangeQueryParameterMDX()

        Dim lp_startFrom As Point = New Point(GBSelectedParameter.Left + txtCurrentValue.Left, GBSelectedParameter.Top + txtCurrentValue.Bottom)
        Dim lp_newStart As Point = Me.PointToScreen(lp_startFrom)

        Dim MyDialog As DialogPopupParamPredefinedList = New DialogPopupParamPredefinedList(QueryParameter)
        MyDialog.StartPosition = FormStartPosition.Manual
        MyDialog.Location = lp_newStart
        MyDialog.ImageList16 = ImageList16
        MyDialog.ImageList16Olap = ImageList16Olap
        ' Prepares the popup to build its list from the MDX query instead of the predefined list.
        MyDialog.InitialiseSubstitutionMDX()
        MyDialog.ShowDialog(Me)

        If MyDialog.DialogOk Then
            QueryParameter.MdxParameterCurrentValue = MyDialog.MdxCommand
            txtCurrentValue.Text = QueryParameter.MdxParameterCurrentValue
        Else
            QueryParameter.MdxParameterCurrentValue = txtCurrentValue.Text
        End If
        MyDialog.Close()
        Me.RemoveOwnedForm(MyDialog)
        MyDialog.Dispose() : MyDialog = Nothing
    End Sub

    Private Sub ChangeQueryParameterSingleALL()
        ' The item types listed here open the hierarchy members popup, and StringExpression opens
        ' the list view popup. An item type in neither group does nothing.
        Select Case QueryParameter.MdxParameterItemType
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.ServerName, _
             GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.DatabaseName, _
            GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.CubeName, _
            GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.DimensionUniqueName, _
            GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.HierarchyUniqueName, _
            GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.LevelUniqueName, _
            GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MemberUniqueName, _
            GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.ChildMemberUniqueName, _
            GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MeasureUniqueName, _
            GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MemberPropertyUniqueName, _
            GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.MemberPropertyDisplayName, _
            GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.ServerDefinedSetUniqueName, _
             GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.FunctionName

                Dim lp_startFrom As Point = New Point(GBSelectedParameter.Left + txtCurrentValue.Left, GBSelectedParameter.Top + txtCurrentValue.Bottom)
                Dim lp_newStart As Point = Me.PointToScreen(lp_startFrom)

                Dim MyDialog As DialogPopupParamHeirarchyMembers = New DialogPopupParamHeirarchyMembers(QueryParameter)
                MyDialog.StartPosition = FormStartPosition.Manual
                MyDialog.Location = lp_newStart
                MyDialog.ImageList16 = ImageList16
                MyDialog.ImageList16Olap = ImageList16Olap
                MyDialog.InitialiseControlState()
                MyDialog.ShowDialog(Me)

                If MyDialog.DialogOk Then
                    QueryParameter.MdxParameterCurrentValue = MyDialog.MdxCommand
                    txtCurrentValue.Text = QueryParameter.MdxParameterCurrentValue
                    ' WithMembers is copied, and the Parent flagged, only when the popup returns a
                    ' non-empty collection. On OK, InitialiseCurrentMdx passes these members on to
                    ' the linked parameters' Parents.
                    If Not (MyDialog.WithMembers Is Nothing) Then
                        If MyDialog.WithMembers.Count > 0 Then
                            QueryParameter.Parent.CheckParamWithMembers = True
                            QueryParameter.WithMembers = MyDialog.WithMembers
                        End If
                    End If
                Else
                    QueryParameter.MdxParameterCurrentValue = txtCurrentValue.Text
                End If
                MyDialog.Close()
                Me.RemoveOwnedForm(MyDialog)
                MyDialog.Dispose() : MyDialog = Nothing
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameterItemTypeEnumeration.StringExpression

                Dim lp_startFrom As Point = New Point(GBSelectedParameter.Left + txtCurrentValue.Left, GBSelectedParameter.Top + txtCurrentValue.Bottom)
                Dim lp_newStart As Point = Me.PointToScreen(lp_startFrom)

                ' String expressions are edited in the list view popup, which returns only a value
                ' and no WithMembers.
                Dim MyDialog As DialogPopupParamListView = New DialogPopupParamListView(QueryParameter)
                MyDialog.StartPosition = FormStartPosition.Manual
                MyDialog.Location = lp_newStart
                MyDialog.ImageList16 = ImageList16
                MyDialog.ImageList16Olap = ImageList16Olap
                MyDialog.InitialiseControlState()
                MyDialog.ShowDialog(Me)

                If MyDialog.DialogOk Then
                    QueryParameter.MdxParameterCurrentValue = MyDialog.MdxCommand
                    txtCurrentValue.Text = QueryParameter.MdxParameterCurrentValue
                Else
                    QueryParameter.MdxParameterCurrentValue = txtCurrentValue.Text
                End If
                MyDialog.Close()
                Me.RemoveOwnedForm(MyDialog)
                MyDialog.Dispose() : MyDialog = Nothing

        End Select
    End Sub

#End Region

#Region "Form icons"

    ''' <summary>
    ''' Sets the button images from ImageList16 by fixed index and sets the form icon. It is public
    ''' and is not called from this class, so the caller decides when it runs. Any exception leaves
    ''' the remaining images and the icon unset.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)

            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32

        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
