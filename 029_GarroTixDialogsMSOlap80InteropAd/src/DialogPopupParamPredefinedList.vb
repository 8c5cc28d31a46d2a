' Lets the user pick one substitution value for a query parameter from a grid, and hands that
' choice back to the caller. The constructor keeps the QueryParameter and lays out an empty grid
' with a header row. The caller then fills the grid with one of two methods:
' InitialiseSubstitutionList copies the parameter's predefined display/key pairs, and
' InitialiseSubstitutionMDX runs the parameter's MDX against a cube and derives display and key
' texts from the members on its first axis. Moving to a data row copies that row's key column into
' mvarMdxCommand and enables OK. OK or Enter sets DialogOk and hides the form, Cancel or Escape
' hides it with DialogOk False, and F1 opens the help topic; the caller reads DialogOk and
' MdxCommand afterwards.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports C1.Win.C1FlexGrid

Imports GarroTix.Controls
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80

Public Class DialogPopupParamPredefinedList
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " Attributes "

    ''' <summary>
    ''' Column indexes of the grid: a running row number, the text shown to the user, and the key
    ''' returned as MdxCommand. Row 0 is the header, so data rows start at 1.
    ''' </summary>
    Private Const FIELD_NUMBER As Integer = 0
    Private Const FIELD_DISPLAY As Integer = 1
    Private Const FIELD_KEY As Integer = 2

    ''' <summary>
    ''' False until OK is clicked or Enter is pressed; Cancel and Escape set it back to False.
    ''' </summary>
    Private mvarDialogOk As Boolean
    ''' <summary>
    ''' Key of the last selected row. It starts as an empty string, so the OK handler falls back to
    ''' the parameter's default value when nothing was chosen.
    ''' </summary>
    Private mvarMdxCommand As String
    ''' <summary>
    ''' Supplies the predefined list, the MDX substitution definition, the server client used to
    ''' reach the cube and the default value. When it is Nothing, both Initialise methods leave the
    ''' grid with only its header.
    ''' </summary>
    Private mvarQueryParameter As QueryParameter

#End Region ' Attributes

#Region " Constructors "

    ''' <summary>
    ''' Only builds the empty header grid; the buttons get their images and texts, and the grid its
    ''' rows, only when one of the Initialise methods is called afterwards.
    ''' </summary>
    Public Sub New(ByRef MyQueryParameter As QueryParameter)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        '
        mvarQueryParameter = MyQueryParameter
        mvarMdxCommand = String.Empty

        InitSubstitutionGrid()

        ' KeyPreview routes key presses to the form before the focused control, which lets
        ' OnMeKeyDown turn Enter, Escape and F1 into button actions even while the grid has focus.
        Me.KeyPreview = True

    End Sub

#End Region ' Constructors

#Region " Properties "

    ''' <summary>
    ''' Reads the key column of the current row on every call, so it reflects the grid even if
    ''' RowColChange has not fired. On the header row, or on any exception, it returns the last
    ''' stored value.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get
            Try
                If Me.C1FlexSubstitutionList.Row > 0 Then
                    mvarMdxCommand = Me.C1FlexSubstitutionList(Me.C1FlexSubstitutionList.Row, 2)
                End If
            Catch ex As Exception
            End Try
            Return mvarMdxCommand
        End Get

    End Property

    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

#End Region ' Properties

#Region " Functions "

    '.........................................................................
    'InitSubstitutionGrid: Inits the substitution grid
    '.........................................................................
#Region " InitSubstitutionGrid "

    ''' <summary>
    ''' Resets the grid to one fixed header row and three columns, with column 0 fixed as the
    ''' row-number column; both Initialise methods append their rows after this header.
    ''' </summary>
    Private Sub InitSubstitutionGrid()

        ' init the substitution grid
        '
        Dim stCol As CellStyle
        Dim stRow As CellStyle

        stRow = Me.C1FlexSubstitutionList.Styles.Add("FixedRow")
        stRow.Font = New System.Drawing.Font(Me.C1FlexSubstitutionList.Font, FontStyle.Regular)
        stRow.BackColor = System.Drawing.SystemColors.ControlLight
        stRow.ForeColor = System.Drawing.SystemColors.ControlText
        stRow.TextAlign = TextAlignEnum.CenterCenter

        stCol = Me.C1FlexSubstitutionList.Styles.Add("FixedCol")
        stCol.Font = New System.Drawing.Font(Me.C1FlexSubstitutionList.Font, FontStyle.Regular)
        stCol.BackColor = System.Drawing.SystemColors.ControlLight
        stCol.ForeColor = System.Drawing.SystemColors.ControlText
        stCol.TextAlign = TextAlignEnum.LeftCenter


        With Me.C1FlexSubstitutionList
            ' Redraw is off while the layout is rebuilt and back on at the end, so the grid paints
            ' once instead of on every change.
            .Redraw = False

            .Rows.Count = 0         ' Remove all rows from grid control (sets the row count to 0).
            .Rows.Fixed = 0         ' No fixed rows to start with
            .Cols.Count = 0         ' NO columns initially
            .Cols.Fixed = 0         ' No fixed columns to start with

            .Clear()                ' Empty the content (string values).
            .Styles.Clear()         ' Empty all styles.

            ' Reset EmptyArea style 
            .Styles.EmptyArea.BackColor = SystemColors.ControlLight

            ' Set Focus style
            .Styles.Focus.BackColor = SystemColors.Highlight
            .Styles.Focus.ForeColor = SystemColors.HighlightText


            .Rows.Count = 1         ' Add an initial row (the one we want to use as the column headers).
            .Cols.Count = 3         ' Set up an initial screen layout with 3 columns
            .Rows.Fixed = 1         ' Fix the first row.
            ' Column 0 becomes a fixed column, so the row numbers are shown like headers beside
            ' the two data columns.
            .Cols.Fixed = 1


            ' Size the columns.
            .Cols(FIELD_NUMBER).Width = 40

            .Cols(FIELD_DISPLAY).Width = 150

            .Cols(FIELD_KEY).Width = 150

            ' Set the styles.
            .Rows(0).Style = stRow
            .Cols(0).Style = stCol

            ' Row 0 are the headers for the columns.
            .Item(0, 0) = "No."
            .Item(0, 1) = "Displayed value"
            .Item(0, 2) = "Substitution value"

            .Refresh()
            .Redraw = True

        End With

    End Sub

#End Region ' InitSubstitutionGrid


    '.........................................................................
    'InitialiseSubstitutionList: Inits the substitution Property Grid and Combobox
    '.........................................................................
#Region " InitialiseSubstitutionList "

    ''' <summary>
    ''' Fills the grid from the parameter's predefined substitution items, one row each in list
    ''' order. Button texts come from localized resources and button images from the image list by
    ''' fixed index; failures there are swallowed, so the grid is still filled. With no parameter,
    ''' no list or an empty list, the grid keeps only its header row.
    ''' </summary>
    Public Sub InitialiseSubstitutionList()

        Try

            Me.ButtonHelp.Image = Me.ImageList16.Images.Item(167)
            Me.ButtonOk.Image = Me.ImageList16.Images.Item(168)
            Me.ButtonCancel.Image = Me.ImageList16.Images.Item(169)
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception
        End Try

        If mvarQueryParameter Is Nothing Then
            Exit Sub
        End If

        If mvarQueryParameter.MdxParameterSubstitutionList Is Nothing Then
            Exit Sub
        End If

        If mvarQueryParameter.MdxParameterSubstitutionList.Count <= 0 Then
            Exit Sub
        End If

        With Me.C1FlexSubstitutionList
            .Redraw = False

            Dim PSI As QueryParameterSubstitutionItem
            For Each PSI In mvarQueryParameter.MdxParameterSubstitutionList
                ' Each item grows the grid by one row and numbers it with its own row index: the
                ' first item lands in row 1 and is numbered 1, the third in row 3 and is numbered
                ' 3.
                .Rows.Count = .Rows.Count + 1
                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1

                .Item(.Rows.Count - 1, 1) = PSI.MdxSubstitutionDisplayName
                .Item(.Rows.Count - 1, 2) = PSI.MdxSubstitutionKeyName
            Next


            .Refresh()
            .Redraw = True

        End With

    End Sub

#End Region ' InitialiseSubstitutionList

    '.........................................................................
    'InitialiseSubstitutionMDX: Inits the substitution grid from an MDX query
    '.........................................................................
#Region " InitialiseSubstitutionMDX "

    ''' <summary>
    ''' Fills the grid by running the parameter's MDX substitution query. It checks the server,
    ''' database, cube and MDX texts, opens the cube through the parameter's server client, executes
    ''' the query and walks every member of every position on axis 0. For each member, the display
    ''' rule and the key rule each add at most one text to their own collection, and the two
    ''' collections are then paired row by row. Any failed check shows a message and leaves the grid
    ''' with just its header.
    ''' </summary>
    Public Sub InitialiseSubstitutionMDX()

        Dim strMsg = ""
        Dim m As Integer
        Dim oCellSet As CellSet

        Try


            Me.ButtonHelp.Image = Me.ImageList16.Images.Item(167)
            Me.ButtonOk.Image = Me.ImageList16.Images.Item(168)
            Me.ButtonCancel.Image = Me.ImageList16.Images.Item(169)
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception
        End Try

        If mvarQueryParameter Is Nothing Then
            Exit Sub
        End If

        'check mdx substitution data
        If mvarQueryParameter.QueryParameterSubstitutionMDX Is Nothing Then
            Exit Sub
        End If

        ' In this mode the key column is hidden and the display column is widened, so the user
        ' sees only the derived captions while column 2 still holds the value returned as
        ' MdxCommand.
        Me.C1FlexSubstitutionList.Cols(1).Width = 250
        Me.C1FlexSubstitutionList.Cols(2).Visible = False


        Dim mdxServerName As String
        Dim mdxDatabaseName As String
        Dim mdxCubeName As String
        Dim mdxMdxCommand As String

        mdxServerName = mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionServerName
        mdxDatabaseName = mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionDatabaseName
        mdxCubeName = mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionCubeName
        mdxMdxCommand = mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionMDX

        ' The message starts with a common heading. Each check below appends its own reason and
        ' stops at the first failure, so only one reason is ever shown.
        strMsg = "Invalid Information" & vbNewLine
        strMsg &= "Please check the parameter values." & vbNewLine

        ' Or does not short-circuit here, but comparing Nothing with an empty string is True in
        ' Visual Basic, so both a missing name and an empty name take this branch.
        If mdxServerName Is Nothing Or mdxServerName = "" Then
            strMsg &= "Invalid server name." & vbNewLine
            MessageBox.Show(Me, strMsg, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If mdxDatabaseName Is Nothing Or mdxDatabaseName = "" Then
            strMsg &= "Invalid database name." & vbNewLine
            MessageBox.Show(Me, strMsg, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If mdxCubeName Is Nothing Or mdxCubeName = "" Then
            strMsg &= "Invalid cube name." & vbNewLine
            MessageBox.Show(Me, strMsg, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If mdxMdxCommand Is Nothing Or mdxMdxCommand = "" Then
            strMsg &= "Invalid mdx command." & vbNewLine
            MessageBox.Show(Me, strMsg, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim oErrorInfo As ErrorInfo.VirtualErrorInfoBase = Nothing
        Dim oParamCaptionCollection As ParameterObjectCollection = Nothing
        Dim oParamKeyCollection As ParameterObjectCollection = Nothing

        Dim oCubeDef As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        ' oErrorInfo is passed to this lookup and to ExecuteCellSet; only its Description and
        ' Source are used, and only when the query returns no cell set.
        oCubeDef = mvarQueryParameter.Client.InteropAdomdServerClient.Cube(mdxServerName, mdxDatabaseName, mdxCubeName, oErrorInfo, True, Nothing)

        If oCubeDef Is Nothing Then
            strMsg &= "could not find the cube." & vbNewLine
            MessageBox.Show(Me, strMsg, "Invalid Parameter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        oCellSet = oCubeDef.ExecuteCellSet(mdxMdxCommand, oErrorInfo)
        ' Without a cell set the method stops. A message appears only if error details were
        ' supplied; otherwise the grid just stays empty.
        If oCellSet Is Nothing Then
            If Not oErrorInfo Is Nothing Then
                MessageBox.Show(Me, oErrorInfo.Description, oErrorInfo.Source, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
            End If
            Exit Sub
        End If


        ' Captions feed the display column and keys feed the hidden column. Both must end with the
        ' same count, because rows are built by pairing index i of each.
        oParamCaptionCollection = New ParameterObjectCollection
        oParamKeyCollection = New ParameterObjectCollection

        'build parameter values list
        m = 0
        Dim MyPos As Microsoft.AnalysisServices.AdomdClient.Position

        ' m advances once per position, so oCellSet(m) for the CellValue rule is the cell of axis
        ' position m however many members its tuple holds.
        For Each MyPos In oCellSet.Axes(0).Positions

            Dim MyMember As Member
            For Each MyMember In MyPos.Members

                ' Display rule: each case takes one text from the member, or from the cube
                ' metadata through ParameterCommonRoutines. The second argument to Add is that
                ' text, or the unique name, prefixed with an underscore. CellValue instead reads
                ' the cell at position m and adds it without a second argument.
                Select Case mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName
                    Case QueryParameterSubstitutionMDXRuleEnumeration.CellValue
                        oParamCaptionCollection.Add(CStr(oCellSet(m).Value))
                    Case QueryParameterSubstitutionMDXRuleEnumeration.DimensionCaption
                        Dim StrValue As String = ParameterCommonRoutines.ExtractDimensionCaption(oCubeDef, MyMember)
                        oParamCaptionCollection.Add(StrValue, "_" & StrValue)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.DimensionName
                        Dim StrValue As String = ParameterCommonRoutines.GetMemberDimensionName(oCubeDef, MyMember, MyMember.LevelDepth)
                        oParamCaptionCollection.Add(StrValue, "_" & StrValue)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.HierarchyCaption
                        Dim StrValue As String = ParameterCommonRoutines.ExtractHierarchyCaption(oCubeDef, MyMember)
                        oParamCaptionCollection.Add(StrValue, "_" & StrValue)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.HierarchyName
                        Dim StrValue As String = ParameterCommonRoutines.GetMemberHierarchyName(oCubeDef, MyMember, MyMember.LevelDepth)
                        oParamCaptionCollection.Add(StrValue, "_" & StrValue)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.LevelCaption
                        Dim StrValue As String = ParameterCommonRoutines.ExtractLevelCaption(oCubeDef, MyMember, MyMember.LevelDepth, False)
                        oParamCaptionCollection.Add(StrValue, "_" & StrValue)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.LevelName
                        oParamCaptionCollection.Add(MyMember.LevelName, "_" & MyMember.LevelName)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.MeasureCaption
                        'if measure 
                        If MyMember.UniqueName.Contains("[Measures]") Then
                            oParamCaptionCollection.Add(MyMember.Caption, "_" & MyMember.UniqueName)
                        End If
                    Case QueryParameterSubstitutionMDXRuleEnumeration.MeasureName
                        'if measure 
                        If MyMember.UniqueName.Contains("[Measures]") Then
                            oParamCaptionCollection.Add(MyMember.UniqueName, "_" & MyMember.UniqueName)
                        End If
                    Case QueryParameterSubstitutionMDXRuleEnumeration.UnameCaption
                        'if not measure dimension
                        Dim StrValue As String = ParameterCommonRoutines.GetMemberDimensionName(oCubeDef, MyMember, MyMember.LevelDepth)
                        If StrValue <> "[Measures]" Then
                            oParamCaptionCollection.Add(MyMember.Caption, "_" & MyMember.UniqueName)
                        End If

                    Case QueryParameterSubstitutionMDXRuleEnumeration.PropertyName
                        ' Both property rules read only the member's first property,
                        ' Properties(0).
                        oParamCaptionCollection.Add(MyMember.Properties(0).Name, "_" & MyMember.Properties(0).Name)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.PropertyValue
                        oParamCaptionCollection.Add(CStr(MyMember.Properties(0).Value), "_" & CStr(MyMember.Properties(0).Value))
                    Case QueryParameterSubstitutionMDXRuleEnumeration.UniqueName
                        'if not measure dimension
                        Dim StrValue As String = ParameterCommonRoutines.GetMemberDimensionName(oCubeDef, MyMember, MyMember.LevelDepth)
                        If StrValue <> "[Measures]" Then
                            oParamCaptionCollection.Add(MyMember.UniqueName, "_" & MyMember.UniqueName)
                        End If
                    ' A rule not listed adds nothing for this member, so pairing it with a listed
                    ' rule for the other column leaves the counts unequal.
                    Case Else
                End Select

                ' Key rule: the same cases as the display rule, adding to the key collection
                ' instead. The two rules are read independently from the parameter's
                ' MdxSubstitutionRule.
                Select Case mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName
                    Case QueryParameterSubstitutionMDXRuleEnumeration.CellValue
                        oParamKeyCollection.Add(CStr(oCellSet(m).Value))
                    Case QueryParameterSubstitutionMDXRuleEnumeration.DimensionCaption
                        Dim StrValue = ParameterCommonRoutines.ExtractDimensionCaption(oCubeDef, MyMember)
                        oParamKeyCollection.Add(StrValue, "_" & StrValue)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.DimensionName
                        Dim StrValue = ParameterCommonRoutines.GetMemberDimensionName(oCubeDef, MyMember, MyMember.LevelDepth)
                        oParamKeyCollection.Add(StrValue, "_" & StrValue)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.HierarchyCaption
                        Dim StrValue = ParameterCommonRoutines.ExtractHierarchyCaption(oCubeDef, MyMember)
                        oParamKeyCollection.Add(StrValue, "_" & StrValue)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.HierarchyName
                        Dim StrValue = ParameterCommonRoutines.GetMemberHierarchyName(oCubeDef, MyMember, MyMember.LevelDepth)
                        oParamKeyCollection.Add(StrValue, "_" & StrValue)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.LevelCaption
                        Dim StrValue = ParameterCommonRoutines.ExtractLevelCaption(oCubeDef, MyMember, MyMember.LevelDepth, False)
                        oParamKeyCollection.Add(StrValue, "_" & StrValue)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.LevelName
                        oParamKeyCollection.Add(MyMember.LevelName, "_" & MyMember.LevelName)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.MeasureCaption
                        'if measure 
                        If MyMember.UniqueName.Contains("[Measures]") Then
                            oParamKeyCollection.Add(MyMember.Caption, "_" & MyMember.UniqueName)
                        End If
                    Case QueryParameterSubstitutionMDXRuleEnumeration.MeasureName
                        'if measure 
                        If MyMember.UniqueName.Contains("[Measures]") Then
                            oParamKeyCollection.Add(MyMember.UniqueName, "_" & MyMember.UniqueName)
                        End If
                    Case QueryParameterSubstitutionMDXRuleEnumeration.UnameCaption
                        'if not measure dimension
                        Dim StrValue As String = ParameterCommonRoutines.GetMemberDimensionName(oCubeDef, MyMember, MyMember.LevelDepth)
                        If StrValue <> "[Measures]" Then
                            oParamKeyCollection.Add(MyMember.Caption, "_" & MyMember.UniqueName)
                        End If

                    Case QueryParameterSubstitutionMDXRuleEnumeration.PropertyName
                        oParamKeyCollection.Add(MyMember.Properties(0).Name, "_" & MyMember.Properties(0).Name)
                    Case QueryParameterSubstitutionMDXRuleEnumeration.PropertyValue
                        oParamKeyCollection.Add(CStr(MyMember.Properties(0).Value), "_" & CStr(MyMember.Properties(0).Value))
                    Case QueryParameterSubstitutionMDXRuleEnumeration.UniqueName
                        'if not measure dimension
                        Dim StrValue As String = ParameterCommonRoutines.GetMemberDimensionName(oCubeDef, MyMember, MyMember.LevelDepth)
                        If StrValue <> "[Measures]" Then
                            oParamKeyCollection.Add(MyMember.UniqueName, "_" & MyMember.UniqueName)
                        End If
                    Case Else
                End Select
            Next
            m += 1
        Next


        ' Guards the pairing below. Example: display rule MeasureCaption and key rule UniqueName
        ' over an axis of three measures give 3 captions and 0 keys, so this message appears and
        ' no rows are added.
        If oParamCaptionCollection.Count <> oParamKeyCollection.Count Then
            strMsg = "The supplied parameter definition has inconsistent information and cannot be properly displayed." & vbNewLine
            strMsg &= "The supplied parameter definition has inconsistent information and cannot be properly displayed."
            MessageBox.Show(Me, strMsg, "Cannot retrieve data!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If oParamCaptionCollection Is Nothing Then
            Exit Sub
        End If

        ' A query with no positions on axis 0, or rules that skipped every member, leave the grid
        ' with only its header.
        If oParamCaptionCollection.Count <= 0 Then
            Exit Sub
        End If

        With Me.C1FlexSubstitutionList
            .Redraw = False

            ' m is reused here as the index into both collections, from 0 to Count-1, so the i-th
            ' caption and the i-th key share a row; rows are numbered as in
            ' InitialiseSubstitutionList.
            For m = 0 To oParamCaptionCollection.Count - 1
                .Rows.Count = .Rows.Count + 1
                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1

                .Item(.Rows.Count - 1, 1) = oParamCaptionCollection.Item(m)
                .Item(.Rows.Count - 1, 2) = oParamKeyCollection.Item(m)

            Next


            .Refresh()
            .Redraw = True

        End With

    End Sub

#End Region ' InitialiseSubstitutionMDX

#End Region ' Functions

#Region " Event Procedures "

    '''***************************************************************************
    '''<summary>
    '''Substitution grid row/column change event procedure
    '''</summary>
    '''<history>
    '''    09/08/2006          created
    '''</history>
    '''***************************************************************************
    Private Sub C1FlexSubstitutionList_RowColChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1FlexSubstitutionList.RowColChange
        ' OK stays disabled unless a data row is current. Moving onto any row below the header
        ' copies that row's key column into mvarMdxCommand and enables OK.
        Me.ButtonOk.Enabled = False
        If Me.C1FlexSubstitutionList.Row > 0 Then
            mvarMdxCommand = Me.C1FlexSubstitutionList(Me.C1FlexSubstitutionList.Row, 2)
            Me.ButtonOk.Enabled = True
        End If
    End Sub
    '''***************************************************************************
    '''<summary>
    '''Dialog on CLICK button event procedure
    '''</summary>
    '''<history>
    '''    09/08/2006          created
    '''</history>
    '''***************************************************************************
    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' MdxCommand re-reads the current row. An empty key, or no row chosen at all, falls back
        ' to the parameter's default value; this also happens when Enter triggers this handler
        ' while the OK button is disabled.
        If MdxCommand = "" Then
            mvarMdxCommand = mvarQueryParameter.MdxParameterDefaultValue
        End If

        mvarDialogOk = True
        ' Hide instead of Close keeps the form and its fields alive, so DialogOk and MdxCommand
        ' can still be read after the form is hidden.
        Me.Hide()
    End Sub
    '''***************************************************************************
    '''<summary>
    '''Dialog on CLICK button event procedure
    '''</summary>
    '''<history>
    '''    09/08/2006          created
    '''</history>
    '''***************************************************************************
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        ' Only the flag changes; mvarMdxCommand keeps whatever row was last selected.
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            ' Chooses the help language from the resource culture: hr-HR opens the Croatian topic.
            ' An empty culture name, any other culture, or no culture set all lead to English, and
            ' any error from the help call is swallowed.
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                    Case "hr-HR"
                        HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.DIALOG_POPUP_PARAMETER_PREDEFINED_LIST, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                        Exit Sub
                    Case ""
                        HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.DIALOG_POPUP_PARAMETER_PREDEFINED_LIST, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
                        Exit Sub
                End Select
            End If

            HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.DIALOG_POPUP_PARAMETER_PREDEFINED_LIST, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)

        Catch ex As Exception
        End Try
    End Sub


    '*************************************************************************************************************
    ' OnMeKeyDown
    '*************************************************************************************************************
#Region " OnMeKeyDown "

    ''' <summary>
    ''' Calls the button handlers directly rather than through the buttons, so Enter accepts without
    ''' checking whether OK is enabled.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Enter Then
            ButtonOk_Click(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            ButtonCancel_Click(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.F1 Then
            ButtonHelp_Click(Nothing, EventArgs.Empty)
        End If

    End Sub

#End Region ' OnMeKeyDown

#End Region ' Event Procedures

End Class
