Imports C1.Win.C1FlexGrid
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility.Documents.Parameters

Partial Class DialogSelectQueryParameters_2
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    Friend WithEvents tabMain As SuperTabStandard
    Friend WithEvents tpParameters As SuperTabPage
    Friend WithEvents tpMdxCommand As SuperTabPage
    Protected Friend WithEvents grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Panel1 As Panel
    Friend WithEvents RBDefaultMdx As RadioButton
    Friend WithEvents RBCurrentMdx As RadioButton
    Friend WithEvents MdxQueryEditor As GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
    Public WithEvents ImageList16 As ImageList
    Public WithEvents ImageList16Olap As ImageList
    Friend WithEvents binder As BindingSource
    Friend WithEvents tbMore As SuperTabPage
    Friend WithEvents txtDataType As TextBox
    Friend WithEvents LabelParameterDataType As Label
    Friend WithEvents txtItemType As TextBox
    Friend WithEvents txtCurrentValue As TextBox
    Friend WithEvents LabelCurrentValue As Label
    Friend WithEvents txtSubstitutionMode As TextBox
    Friend WithEvents LabelItemType As Label
    Friend WithEvents txtDefaultValue As TextBox
    Friend WithEvents LabelDefaultValue As Label
    Friend WithEvents LabelSubstitutionMode As Label
    Friend WithEvents btnReset As CubesPlayer.GlassButton
    Friend WithEvents btnChange As CubesPlayer.GlassButton
    Friend WithEvents Splitter1 As Splitter
    Friend WithEvents pnlReplacement As Panel
    Public WithEvents elementFinder As GarroTix.WinForms.ElementFinder
    Friend WithEvents elementEditor As GarroTix.WinForms.ElementEditor
    Friend WithEvents btnReplacementDialog As Button
    Friend WithEvents txtDescription As TextBox
    Friend WithEvents Panel2 As Panel

    Private mvarDefaultMdx As String = ""
    Private mvarCurrentMdx As String = ""
    Private dataSource As New DocumentParameters()

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal MyQueryParameters As QueryParameters, Optional ByVal MySelectedLanguage As LanguageEnum = 0, Optional ByVal showMdxTab As Boolean = True)
        Me.showMdxTab = showMdxTab
        InitializeComponent()
        Try
            If Me.showMdxTab Then tabMain.SuperTabPages.Add(tpMdxCommand)
            mvarQueryParameters = MyQueryParameters
            SelectedLanguage = MySelectedLanguage
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
        PanelTop.Visible = False
        Me.FormBorderStyle = FormBorderStyle.None
    End Sub

    Private Sub InitialiseControlState()
        Dim emptyRange As CellRange
        MdxQueryEditor.MdxCommand = DefaultMdx
        tpParameters.BackColor = Color.LightSteelBlue
        If mvarCulture Is Nothing Then
            mvarCulture = Globalization.CultureInfo.CurrentCulture
            mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
        End If
        My.Resources.CubePlayerLocalization.Culture = mvarCulture
        ResetLocalization()
        mvarQueryParameters.Parent.ParemeterisedMdxCommand = ""

        For Each param As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter In mvarQueryParameters
            If Not param.IsHidden Then
                Dim docParam As DocumentParameter
                If param.MdxParameterCurrentValue <> param.MdxParameterDefaultValue Then
                    docParam = New DocumentParameter(param.MdxParameterName, param.MdxParameterCurrentValue, True)
                    param.MdxParameterIsIncluded = True
                Else
                    docParam = New DocumentParameter(param.MdxParameterName, param.MdxParameterDefaultValue, True)
                End If
                If param.MdxParameterCurrentValue = param.MdxParameterDefaultValue Then
                    If Not String.IsNullOrEmpty(param.Caption) Then
                        docParam.Value.DisplayValue = param.Caption
                    Else
                        If String.IsNullOrEmpty(param.DefaultCaption) Then
                            If param.MdxParameterItemType = QueryParameterItemTypeEnumeration.MemberPropertyDisplayName Then
                                param.DefaultCaption = param.MdxParameterDefaultValue
                            Else
                                param.DefaultCaption = GetStringCaption(param)
                                If param.DefaultCaption = ErrorMessage_NoConnectionForGetCaption Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00050_CANNOT_CONNECT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                                    Return
                                End If
                            End If
                        End If
                        docParam.Value.DisplayValue = param.DefaultCaption
                    End If
                Else
                    If String.IsNullOrEmpty(param.CurrentCaption) Then param.CurrentCaption = GetStringCaption(param)
                    docParam.Value.DisplayValue = param.CurrentCaption
                End If
                dataSource.Add(docParam)
            End If
        Next

        InitialiseCurrentMdx()

        Try
            binder.DataSource = dataSource
            grid.DataSource = binder
            grid.Cols("Value").DataType = GetType(DocumentParameter)
            grid.Cols("Value").StyleDisplay.TextAlign = TextAlignEnum.LeftCenter
            grid.Cols("Value").TextAlign = TextAlignEnum.LeftCenter
            grid.Styles.Normal.Border.Direction = BorderDirEnum.Horizontal
            grid.Styles.Normal.Border.Width = 2
            grid.Styles.Highlight.BackColor = Color.FromArgb(50, 255, 255, 0)
            grid.Styles.Highlight.Border.Direction = BorderDirEnum.Horizontal
            grid.Styles.Highlight.Border.Color = Color.FromArgb(140, 255, 200, 0)
            grid.Styles.Highlight.Border.Width = 3
            grid.Styles.Highlight.ForeColor = grid.Styles.Normal.ForeColor
            grid.Styles.Focus.ParseString(grid.Styles.Highlight.BuildString())
            grid.AutoSizeRows()
        Catch ex As Exception
            MessageBox.Show("1", "CP", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

        Try
            Dim fnt As Font = grid.Cols(1).Style.Font
            Dim maxWidth As Double = 0
            Using img As Image = New Bitmap(500, 500), gr As Graphics = Graphics.FromImage(img)
                For Each param As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter In mvarQueryParameters
                    Dim textSize As SizeF = gr.MeasureString(param.MdxParameterName, fnt, 1000)
                    If textSize.Width > maxWidth Then maxWidth = textSize.Width
                Next
            End Using
            grid.Cols(1).Width = Convert.ToInt32(maxWidth) + 5
            If grid.Cols(1).Width < 40 Then grid.Cols(1).Width = 40
        Catch ex As Exception
            MessageBox.Show("2", "CP", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

        Try
            AddHandler grid.AfterSelChange, AddressOf grid_AfterSelChange
            grid_AfterSelChange(grid, New RangeEventArgs(emptyRange, grid.Selection))
            tabMain.SelectedPageIndex = 0
            Me.KeyPreview = True
            MdxQueryEditor.IsReadOnly = True
        Catch ex As Exception
            MessageBox.Show("3", "CP", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub InitialiseCurrentMdx(Optional ByRef MyWithMembers As ArrayList = Nothing)
        ReplaceHiddenParams(mvarQueryParameters)
        mvarQueryParameters.Parent.InitialiseCurrentMdx(MyWithMembers)
    End Sub

    Private Sub InitialiseSelectedItem()
        If QueryParameter IsNot Nothing Then
            Select Case QueryParameter.MdxParameterSubstitutionMode
                Case QueryParameterSubstitutionModeEnumeration.ReplaceThisInstanceOnly
                    txtSubstitutionMode.Text = "Replace this instance only"
                Case QueryParameterSubstitutionModeEnumeration.ReplaceAllInstances
                    txtSubstitutionMode.Text = "Replace all instances"
                Case QueryParameterSubstitutionModeEnumeration.SelectFromPredefinedList
                    txtSubstitutionMode.Text = "Select from the predefined list"
                Case QueryParameterSubstitutionModeEnumeration.BuildListFromMdxQuery
                    txtSubstitutionMode.Text = "Build the list from the MDX query"
            End Select
            Select Case QueryParameter.MdxParameterType
                Case QueryParameterTypeEnumeration.RealNumber
                    txtDataType.Text = "Real number"
                Case QueryParameterTypeEnumeration.LogicalOperator
                    txtDataType.Text = "Logical operator"
                Case QueryParameterTypeEnumeration.IntegerOrLong
                    txtDataType.Text = "Integer or long number"
                Case QueryParameterTypeEnumeration.StringExpression
                    txtDataType.Text = "String expression"
            End Select
            Select Case QueryParameter.MdxParameterItemType
                Case QueryParameterItemTypeEnumeration.ChildMemberUniqueName
                    txtItemType.Text = "Child member unique name"
                Case QueryParameterItemTypeEnumeration.OlapCubeName
                    txtItemType.Text = "OLAP cube name"
                Case QueryParameterItemTypeEnumeration.OlapDatabaseName
                    txtItemType.Text = "OLAP database name"
                Case QueryParameterItemTypeEnumeration.DimensionUniqueName
                    txtItemType.Text = "Dimension unique name"
                Case QueryParameterItemTypeEnumeration.FunctionName
                    txtItemType.Text = "Function name"
                Case QueryParameterItemTypeEnumeration.HierarchyUniqueName
                    txtItemType.Text = "Hierarchy unique name"
                Case QueryParameterItemTypeEnumeration.LevelUniqueName
                    txtItemType.Text = "Level unique name"
                Case QueryParameterItemTypeEnumeration.MeasureUniqueName
                    txtItemType.Text = "Measure unique name"
                Case QueryParameterItemTypeEnumeration.MemberPropertyUniqueName
                    txtItemType.Text = "Member property unique name"
                Case QueryParameterItemTypeEnumeration.MemberPropertyDisplayName
                    txtItemType.Text = "Member property display name"
                Case QueryParameterItemTypeEnumeration.MemberUniqueName
                    txtItemType.Text = "Member unique name"
                Case QueryParameterItemTypeEnumeration.OlapServerName
                    txtItemType.Text = "OLAP server name"
                Case QueryParameterItemTypeEnumeration.ServerDefinedSetUniqueName
                    txtItemType.Text = "Server-defined set unique name"
                Case QueryParameterItemTypeEnumeration.StringExpression
                    txtItemType.Text = "String expression"
            End Select
            txtDefaultValue.Text = QueryParameter.MdxParameterDefaultValue
            txtCurrentValue.Text = QueryParameter.MdxParameterCurrentValue
            txtDescription.Text = QueryParameter.MdxParameterDescription
        End If
    End Sub

    Private Sub ResetCurrentMdx()
        mvarQueryParameters.Parent.ResetCurrentMdx()
    End Sub
End Class
