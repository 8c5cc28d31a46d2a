' A dialog that lists the parameters of a query in a grid, shows the details of the selected one,
' and keeps hidden parameters in step with the values of the parameters they link to.
' InitialiseControlState turns each visible QueryParameter into a DocumentParameter in dataSource,
' choosing its display caption, and only then rebuilds the current MDX, because
' ReplaceHiddenParams reads its values from dataSource. The grid is bound to dataSource through
' binder, so grid row N (after the header row) matches dataSource item N-1. The MDX text itself
' lives on the Parent of the parameter collection, and the properties here only read it.
Imports System.Globalization
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Deployment
Imports GarroTix.Utility.Documents.Parameters

Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms

Imports System.ComponentModel

Imports ICSharpCode.TextEditor.Document

Imports ICSharpCode.TextEditor


Imports GarroTix.WinForms.ElementFinder

Partial Public Class DialogSelectQueryParameters2

#Region "Declarations"

    Inherits Forms.FormBase.DialogPopupBaseNoTab
    Implements Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' One entry per visible parameter, in collection order; hidden parameters never get an entry,
    ''' so this list can be shorter than mvarQueryParameters.
    ''' </summary>
    Private dataSource As New GarroTix.Utility.Documents.Parameters.DocumentParameters
#End Region

    ''' <summary>
    ''' showMdxTab is stored before InitializeComponent runs, so it is already set while the
    ''' components are being built.
    ''' </summary>
    Public Sub New(ByVal MyQueryParameters As QueryParameters,
                   Optional ByVal MySelectedLanguage As Connectors.MSOlap80.Constants.LanguageEnum = Connectors.MSOlap80.Constants.LanguageEnum.English,
                   Optional ByVal showMdxTab As Boolean = True)

        ' This call is required by the Windows Form Designer.
        Me.showMdxTab = showMdxTab
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        mvarQueryParameters = MyQueryParameters
        SelectedLanguage = MySelectedLanguage


    End Sub

    ''' <summary>
    ''' Builds the grid contents from the parameters, then styles and sizes the grid and selects the
    ''' first tab; it must run after the constructor has set mvarQueryParameters.
    ''' </summary>
    Private Sub InitialiseControlState()
        MdxQueryEditor.MdxCommand = DefaultMdx
        tpParameters.BackColor = Color.LightSteelBlue
        Dim DocParameter As DocumentParameter
        Dim MemberParam As QueryParameter
        Dim RowParameter As QueryParameter
        Dim u As Integer

        If mvarCulture Is Nothing Then
            mvarCulture = CultureInfo.CurrentCulture
            mvarCulture = CultureInfo.CreateSpecificCulture("")
        End If

        ' The resource culture is set before ResetLocalization, so the refreshed texts use
        ' mvarCulture.
        My.Resources.CubePlayerLocalization.Culture = mvarCulture
        ResetLocalization()


        ' Hidden parameters are those where the mdxparameterLink = the mdxparametername 
        ' of another parameter

        mvarQueryParameters.Parent.ParemeterisedMdxCommand = ""

        ' Hidden parameters are skipped here and get their values later from ReplaceHiddenParams.
        For Each MemberParam In mvarQueryParameters

            If MemberParam.IsHidden = False Then

                ' If the current value of the parameter is not equal to the default value then
                'display the current value and set the IsIncluded flag to true.
                ' Set the original value of the parameters to the default value.
                If MemberParam.MdxParameterCurrentValue <> MemberParam.MdxParameterDefaultValue Then
                    ' A changed value is shown as the current value and marks the parameter as
                    ' included, so it is applied to the query.
                    DocParameter = New DocumentParameter(MemberParam.MdxParameterName,
                                                     MemberParam.MdxParameterCurrentValue, True)
                    MemberParam.MdxParameterIsIncluded = True
                Else
                    ' An unchanged value is shown from the default value, and the include flag is
                    ' left as it is.
                    DocParameter = New DocumentParameter(MemberParam.MdxParameterName,
                                                     MemberParam.MdxParameterDefaultValue, True)
                End If

                ' The caption used comes from Caption first, then from a cached DefaultCaption,
                ' and only then from a lookup that is stored on the parameter for the next time.
                If MemberParam.MdxParameterCurrentValue = MemberParam.MdxParameterDefaultValue Then
                    If Not String.IsNullOrEmpty(MemberParam.Caption) Then
                        DocParameter.Value.DisplayValue = MemberParam.Caption
                    Else
                        If String.IsNullOrEmpty(MemberParam.DefaultCaption) Then
                            ' Member property name parameters use their default value as the
                            ' caption, with no lookup.
                            If MemberParam.MdxParameterItemType = QueryParameterItemTypeEnumeration.qpiMemberPropertyName Then
                                MemberParam.DefaultCaption = MemberParam.MdxParameterDefaultValue
                            Else
                                MemberParam.DefaultCaption = GetStringCaption(MemberParam)
                                ' When the lookup returns the no-connection marker, the whole
                                ' method stops: entries added so far stay in dataSource, but the
                                ' MDX is not rebuilt and the grid is neither bound nor styled.
                                If MemberParam.DefaultCaption = ErrorMessage_NoConnectionForGetCaption Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00050_CANNOT_CONNECT, "CubePlayer", MessageBoxButtons.OK,
                                              MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            End If
                        End If
                        DocParameter.Value.DisplayValue = MemberParam.DefaultCaption
                    End If
                Else
                    ' For a changed value the caption is looked up only once and cached in
                    ' CurrentCaption; this branch does not check for the no-connection marker.
                    If String.IsNullOrEmpty(MemberParam.CurrentCaption) Then
                        MemberParam.CurrentCaption = GetStringCaption(MemberParam)
                    End If
                    DocParameter.Value.DisplayValue = MemberParam.CurrentCaption
                End If

                dataSource.Add(DocParameter)
            End If
        Next

        ' Must follow the loop, because hidden parameters copy their values from the dataSource
        ' entries built above.
        InitialiseCurrentMdx()

        binder.DataSource = dataSource
        grid.DataSource = binder
        ' The Value column is typed as DocumentParameter, so the grid handles the whole object
        ' rather than a plain string.
        grid.Cols("Value").DataType = GetType(GarroTix.Utility.Documents.Parameters.DocumentParameter)
        grid.Cols("Value").StyleDisplay.TextAlign = TextAlignEnum.LeftCenter
        grid.Cols("Value").TextAlign = TextAlignEnum.LeftCenter
        grid.Styles.Normal.Border.Direction = BorderDirEnum.Horizontal
        grid.Styles.Normal.Border.Width = 2
        grid.Styles.Highlight.BackColor = Color.FromArgb(50, 255, 255, 0)
        grid.Styles.Highlight.Border.Direction = BorderDirEnum.Horizontal
        grid.Styles.Highlight.Border.Color = Color.FromArgb(140, 255, 200, 0)
        grid.Styles.Highlight.Border.Width = 3
        grid.Styles.Highlight.ForeColor = grid.Styles.Normal.ForeColor
        ' The focus style is copied from the highlight style, so the focused cell looks the same
        ' as the highlighted row.
        grid.Styles.Focus.ParseString(grid.Styles.Highlight.BuildString)

        grid.AutoSizeRows()

        ' A scratch bitmap supplies a Graphics object for measuring the text; both are disposed
        ' right after the loop.
        Dim bmp As New Bitmap(500, 500)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim f As Font = grid.Cols(1).Style.Font
        Dim maxW As Double = 0
        Dim sz As SizeF
        ' Every parameter is measured, hidden ones included, even though hidden ones have no grid
        ' row.
        For Each RowParameter In mvarQueryParameters
            sz = g.MeasureString(RowParameter.MdxParameterName, f, 1000)
            If (sz.Width > maxW) Then
                maxW = sz.Width
            End If
        Next
        g.Dispose()
        bmp.Dispose()

        ' Column 1 is as wide as the widest name plus 5, and at least 40; for example, a widest
        ' name of 83.6 rounds to 84, giving a width of 89.
        grid.Cols(1).Width = Convert.ToInt32(maxW) + 5
        If (grid.Cols(1).Width < 40) Then
            grid.Cols(1).Width = 40
        End If

        AddHandler grid.AfterSelChange, AddressOf grid_AfterSelChange
        ' The handler is called once by hand with the current selection, so whatever it does for a
        ' change of selection also happens for the first row.
        grid_AfterSelChange(grid, New RangeEventArgs(Nothing, grid.Selection))

        If mvarQueryParameters(0).IsExecuted = True Then
            u = 0
        Else
            u = 0
        End If

        tabMain.SelectedPageIndex = 0
        Me.KeyPreview = True
        MdxQueryEditor.IsReadOnly = True
    End Sub

#Region "MDX"

    Private mvarCurrentMdx As String = ""
    ''' <summary>
    ''' Hidden parameters are refreshed first, so the Parent rebuilds the MDX from their linked
    ''' values.
    ''' </summary>
    Private Sub InitialiseCurrentMdx(Optional ByRef MyWithMembers As ArrayList = Nothing)
        ReplaceHiddenParams(mvarQueryParameters)
        mvarQueryParameters.Parent.InitialiseCurrentMdx(MyWithMembers)
    End Sub


    ''' <summary>
    ''' Fills the read-only detail boxes from the selected parameter; a value that none of the Case
    ''' branches matches leaves that box showing the text of the previous selection.
    ''' </summary>
    Private Sub InitialiseSelectedItem()
        If QueryParameter Is Nothing = False Then
            Select Case QueryParameter.MdxParameterSubstitutionMode
                Case QueryParameterSubstitutionModeEnumeration.qpsInstance
                    txtSubstitutionMode.Text = "Replace this instance only"

                Case QueryParameterSubstitutionModeEnumeration.qpsAll
                    txtSubstitutionMode.Text = "Replace all instances"

                Case QueryParameterSubstitutionModeEnumeration.qpsAllFromList
                    txtSubstitutionMode.Text = "Select from the predefined list"

                Case QueryParameterSubstitutionModeEnumeration.qpsAllFromQuery
                    txtSubstitutionMode.Text = "Build the list from the MDX query"

            End Select

            Select Case QueryParameter.MdxParameterType
                Case QueryParameterTypeEnumeration.qptNumericReal
                    txtDataType.Text = "Real number"

                Case QueryParameterTypeEnumeration.qptNumericLogical
                    txtDataType.Text = "Logical operator"

                Case QueryParameterTypeEnumeration.qptNumericInteger
                    txtDataType.Text = "Integer or long number"

                Case QueryParameterTypeEnumeration.qptString
                    txtDataType.Text = "String expression"
            End Select

            Select Case QueryParameter.MdxParameterItemType
                Case QueryParameterItemTypeEnumeration.qpiChildrenMemberUname
                    txtItemType.Text = "Child member unique name"

                Case QueryParameterItemTypeEnumeration.qpiCubeName
                    txtItemType.Text = "OLAP cube name"

                Case QueryParameterItemTypeEnumeration.qpiDatabaseName
                    txtItemType.Text = "OLAP database name"

                Case QueryParameterItemTypeEnumeration.qpiDimensionUname
                    txtItemType.Text = "Dimension unique name"

                Case QueryParameterItemTypeEnumeration.qpiFunctionName
                    txtItemType.Text = "Function name"

                Case QueryParameterItemTypeEnumeration.qpiHierarchyUname
                    txtItemType.Text = "Hierarchy unique name"

                Case QueryParameterItemTypeEnumeration.qpiLevelUname
                    txtItemType.Text = "Level unique name"

                Case QueryParameterItemTypeEnumeration.qpiMeasureUname
                    txtItemType.Text = "Measure unique name"

                Case QueryParameterItemTypeEnumeration.qpiMemberProperty
                    txtItemType.Text = "Member property unique name"

                Case QueryParameterItemTypeEnumeration.qpiMemberPropertyName
                    txtItemType.Text = "Member property display name"

                Case QueryParameterItemTypeEnumeration.qpiMemberUname
                    txtItemType.Text = "Member unique name"

                Case QueryParameterItemTypeEnumeration.qpiServername
                    txtItemType.Text = "OLAP server name"

                Case QueryParameterItemTypeEnumeration.qpiSetUname
                    txtItemType.Text = "Server-defined set unique name"

                Case QueryParameterItemTypeEnumeration.qpiString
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


    ''' <summary>
    ''' For each hidden parameter, finds the parameter named by LinkedTo and copies that parameter's
    ''' value from dataSource, trimmed, into the hidden parameter's value and caption, and marks it
    ''' as included.
    ''' </summary>
    Public Sub ReplaceHiddenParams(ByRef m As QueryParameters)
        Dim mp As QueryParameter
        Dim lp As QueryParameter
        Dim currentValue As String
        Dim d As DocumentParameter
        For Each mp In m
            If mp.IsHidden Then
                lp = m(mp.LinkedTo)
                If Not lp Is Nothing Then
                    currentValue = ""
                    ' The loop does not stop at the first match, so if several entries share the
                    ' name, the last one wins.
                    For Each d In dataSource
                        If d.Name = lp.MdxParameterName Then
                            currentValue = d.Value.ToString
                        End If
                    Next
                    currentValue = currentValue.Trim()
                    mp.MdxParameterCurrentValue = currentValue
                    mp.CurrentCaption = currentValue
                    mp.MdxParameterIsIncluded = True
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Does the same as ReplaceHiddenParams but takes the linked parameter's Caption instead of a
    ''' grid value, so it can be used when dataSource has not been filled.
    ''' </summary>
    Public Sub ReplaceHiddenParamsNoDataSource(ByVal m As QueryParameters)
        Dim mp As QueryParameter
        Dim lp As QueryParameter
        Dim currentValue As String
        For Each mp In m
            If mp.IsHidden Then
                lp = m(mp.LinkedTo)
                If Not lp Is Nothing Then


                    currentValue = ""


                    currentValue = lp.Caption
                    currentValue = currentValue.Trim()
                    mp.MdxParameterCurrentValue = currentValue
                    mp.CurrentCaption = currentValue
                    mp.MdxParameterIsIncluded = True
                End If
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' The unparameterised MDX of the owning query, used to seed the editor; it is empty when there
    ''' are no parameters or no Parent.
    ''' </summary>
    Public ReadOnly Property DefaultMdx() As String
        Get
            If mvarQueryParameters Is Nothing Then
                Return ""
            Else
                If mvarQueryParameters.Parent Is Nothing Then
                    Return ""
                Else
                    Return mvarQueryParameters.Parent.DefaultMdxCommand
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' The MDX as last built by the Parent, with parameter values substituted.
    ''' </summary>
    Public ReadOnly Property CurrentMdx() As String
        Get
            If mvarQueryParameters Is Nothing Then
                Return ""
            Else
                If mvarQueryParameters.Parent Is Nothing Then
                    Return ""
                Else
                    Return mvarQueryParameters.Parent.MdxCommand
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Row 0 is the header, so grid row N maps to parameter N-1. This mapping only holds when no
    ''' parameter is hidden; for example, 5 parameters with 1 hidden give 4 data rows, 5 does not
    ''' equal 4, and the property returns Nothing.
    ''' </summary>
    Public ReadOnly Property QueryParameter() As QueryParameter
        Get
            If grid.Row <= 0 Then
                Return Nothing
            Else
                If mvarQueryParameters.Count = grid.Rows.Count - 1 Then
                    Return mvarQueryParameters(grid.Row - 1)
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the text of the top panel of the dialog.
    ''' </summary>
    Public Property Caption() As String
        Get
            Return PanelTop.PanelText
        End Get
        Set(ByVal value As String)
            PanelTop.PanelText = value
        End Set
    End Property
End Class
