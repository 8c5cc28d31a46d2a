' Sets up the query-parameters dialog when it opens. Each visible query parameter becomes a
' DocumentParameter row with a readable caption; the rows are bound to the flex grid, which is
' then styled and sized, and the selection wiring is put in place. InitialiseControlState and
' InitialiseControlStateRAG do the same work, and IsItRAGexecution decides which one runs. Both
' clear the parent's parameterised MDX, fill the shared dataSource, then call
' InitialiseCurrentMdx, which on its first pass snapshots default values before the parent
' rebuilds the MDX. Captions come from GetStringCaption and are cached on each QueryParameter; a
' no-connection result either aborts setup or falls back to the raw value, depending on whether
' the value was changed.
Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1FlexGrid

Imports GarroTix.Controls.MSOlap80.InteropAdomd

Imports GarroTix.Utility
Imports GarroTix.Utility.Extensions
Imports GarroTix.Forms.FormBase
Imports GarroTix.Utility.Documents

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Partial Public Class DialogSelectQueryParameters1
    Inherits DialogPopupBaseNoTab

#Region " Private member variables "

    ' used to initialise the Query Parameters MDX if not already set

    ' To indicate if we are in the RAG execution mode

#End Region

#Region " Initialisation methods "

    ''' <summary>
    ''' Runs the setup in a fixed order: build rows, rebuild the MDX, bind and style the grid, size
    ''' the name column, then wire selection. The grid work is split over three Try blocks, so a
    ''' failure in one shows its own message box and the later blocks still run.
    ''' </summary>
    Private Sub InitialiseControlState()
        Dim dp As GarroTix.Utility.Documents.Parameters.DocumentParameter
        Dim qp As QueryParameter
        Dim style As C1.Win.C1FlexGrid.CellStyle
        Dim styleFixedRow As C1.Win.C1FlexGrid.CellStyle
        Dim styleFixedCol As C1.Win.C1FlexGrid.CellStyle
        Dim styleXAxisCol As C1.Win.C1FlexGrid.CellStyle
        Dim errI As System.Exception

        ' In RAG mode all the work is delegated and nothing in the Else branch runs.
        If Me.IsItRAGexecution Then
            InitialiseControlStateRAG()

        Else
            ' The editor receives DefaultMdx here and is made read-only at the end of setup, so
            ' this text is for display only.
            Me.MdxQueryEditor.MdxCommand = Me.DefaultMdx
            Me.tpParameters.BackColor = Color.LightSteelBlue

            If mvarCulture Is Nothing Then
                mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
            End If

            ' set the resource manager to the current culture
            My.Resources.CubePlayerLocalization.Culture = mvarCulture

            ' set the local variables to the current localization (mvarCulture)
            ResetLocalization()

            ' Cleared before the rows are built; InitialiseCurrentMdx after the loop fills it
            ' again, so between these two steps the parent holds an empty command.
            Me.mvarQueryParameters.Parent.ParemeterisedMdxCommand = ""

            ' populate the datasource with visible parameters
            For Each qp In mvarQueryParameters
                ' Hidden parameters get no grid row, but they still take part in the MDX rebuild
                ' and in the name-width measurement below.
                If Not qp.IsHidden Then

                    ' A changed value is shown in the row and marked included. This method only
                    ' ever sets MdxParameterIsIncluded to True. Example: current [Region].[North]
                    ' against default [Region].[South] gives a row holding [Region].[North] with
                    ' the include flag set.
                    Dim comparison As Boolean = qp.MdxParameterCurrentValue <> qp.MdxParameterDefaultValue
                    If comparison Then
                        dp = New GarroTix.Utility.Documents.Parameters.DocumentParameter(qp.MdxParameterName, qp.MdxParameterCurrentValue, True)
                        qp.MdxParameterIsIncluded = True
                    Else
                        dp = New GarroTix.Utility.Documents.Parameters.DocumentParameter(qp.MdxParameterName, qp.MdxParameterDefaultValue, True)
                    End If

                    ' The test is the exact opposite of the one above, so exactly one of the two
                    ' caption branches runs for each row.
                    comparison = qp.MdxParameterCurrentValue = qp.MdxParameterDefaultValue
                    If comparison Then
                        ' Caption precedence for an unchanged value: Caption first, then a cached
                        ' DefaultCaption, then a lookup. A successful lookup is cached, so reopening
                        ' the dialog does not query again.
                        If Not String.IsNullOrEmpty(qp.Caption) Then
                            dp.Value.DisplayValue = qp.Caption

                        ElseIf String.IsNullOrEmpty(qp.DefaultCaption) Then
                            ' For a member property display name, the default value is already
                            ' readable text, so it becomes the caption without any server lookup.
                            If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.IT_MemberPropertyDisplayName Then
                                qp.DefaultCaption = qp.MdxParameterDefaultValue
                            Else
                                qp.DefaultCaption = Me.GetStringCaption(qp)
                                ' GetStringCaption reports a missing connection by returning the
                                ' sentinel ErrorMessage_NoConnectionForGetCaption rather than
                                ' throwing, so its result is compared against that sentinel.
                                comparison = qp.DefaultCaption = ErrorMessage_NoConnectionForGetCaption
                                If comparison Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00050_CANNOT_CONNECT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

                                    ' Leaving here skips the remaining parameters,
                                    ' InitialiseCurrentMdx, grid binding and handler wiring. Rows
                                    ' already added to dataSource stay in it.
                                    Exit Sub
                                End If
                            End If
                            dp.Value.DisplayValue = qp.DefaultCaption

                        Else
                            dp.Value.DisplayValue = qp.DefaultCaption
                        End If

                    Else
                        ' A successful lookup result is cached in CurrentCaption and shown as returned.
                        If String.IsNullOrEmpty(qp.CurrentCaption) Then
                            ' The lookup runs only when nothing is cached, so reopening the dialog
                            ' with the same changed value makes no server call.
                            qp.CurrentCaption = Me.GetStringCaption(qp)
                        End If
                        If qp.CurrentCaption = ErrorMessage_NoConnectionForGetCaption Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00050_CANNOT_CONNECT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ' Clearing the cache makes the next opening try the lookup again.
                            ' Meanwhile the row shows the raw MDX value instead of the error text.
                            qp.CurrentCaption = Nothing
                            dp.Value.DisplayValue = qp.MdxParameterCurrentValue
                        Else
                            dp.Value.DisplayValue = qp.CurrentCaption
                        End If
                    End If

                    ' dataSource keeps the order of mvarQueryParameters, minus hidden entries, and
                    ' that becomes the grid row order after binding.
                    Me.dataSource.Add(dp)
                End If
            Next

            ' set the Query Parameters Mdx Command (ParemeterisedMdxCommand)
            ' by propagating the original Mdx from the Task Pane selection
            Me.InitialiseCurrentMdx()

            ' set-up data source
            Try
                ' The grid binds through binder rather than to the list directly. The "Value"
                ' column used next exists only once binding has produced columns from
                ' DocumentParameter's members, so binding must come first.
                Me.binder.DataSource = Me.dataSource
                Me.grid.DataSource = Me.binder

                Me.grid.Cols("Value").DataType = GetType(GarroTix.Utility.Documents.Parameters.DocumentParameter)

                Me.grid.Cols("Value").StyleDisplay.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                Me.grid.Cols("Value").TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                ' set basic styles
                Me.grid.Styles.Normal.Border.Direction = BorderDirEnum.Horizontal
                Me.grid.Styles.Normal.Border.Width = 2

                ' Highlight uses a translucent fill and a stronger border, and takes its ForeColor
                ' from Normal, so selected text keeps its normal colour.
                Me.grid.Styles.Highlight.BackColor = Color.FromArgb(50, 255, 255, 0)
                Me.grid.Styles.Highlight.Border.Direction = BorderDirEnum.Horizontal
                Me.grid.Styles.Highlight.Border.Color = Color.FromArgb(140, 255, 200, 0)
                Me.grid.Styles.Highlight.Border.Width = 3
                Me.grid.Styles.Highlight.ForeColor = Me.grid.Styles.Normal.ForeColor

                ' highlight current cell using current style
                Me.grid.Styles.Focus.ParseString(Me.grid.Styles.Highlight.BuildString)
                Me.grid.Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)

                'FixedRow
                styleFixedRow = Me.grid.Styles.Add("FixedRow")
                styleFixedRow.Font = New System.Drawing.Font(Me.grid.Font, FontStyle.Regular)
                styleFixedRow.BackColor = Color.DarkBlue
                styleFixedRow.ForeColor = Color.White
                styleFixedRow.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                'FixedCol
                styleFixedCol = Me.grid.Styles.Add("FixedCol")
                styleFixedCol.Font = New System.Drawing.Font(Me.grid.Font, FontStyle.Regular)
                styleFixedCol.BackColor = Color.DarkBlue
                styleFixedCol.ForeColor = Color.White
                styleFixedCol.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                'fixedCol Style
                styleXAxisCol = Me.grid.Styles.Add("XAxisCol")
                styleXAxisCol.Font = New System.Drawing.Font(Me.grid.Font, FontStyle.Regular)
                styleXAxisCol.BackColor = Color.White
                styleXAxisCol.ForeColor = Color.Black
                styleXAxisCol.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                'Selected Items
                style = Me.grid.Styles.Add("SelectStyle", styleFixedRow)
                ' SelectStyle is created from FixedRow, so it inherits that style's font, white
                ' foreground and centred alignment; only the background is overridden.
                style.BackColor = Color.Honeydew

                'assign fixed styles
                Me.grid.Rows(0).Style = styleFixedRow
                ' Column 0 is the fixed column. Column 1 is sized below from the parameter names,
                ' measured in this XAxisCol style's font.
                Me.grid.Cols(0).Style = styleFixedCol
                Me.grid.Cols(1).Style = styleXAxisCol

                'autosize rows
                Me.grid.AutoSizeRows()
            Catch errI
                ' The bare digits 1, 2 and 3 tell which of the three setup blocks failed; the
                ' exception text itself is not shown.
                MessageBox.Show("1", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' The bitmap exists only to obtain a Graphics object for MeasureString; the Using
            ' blocks dispose of both.
            Try
                'image/graphics to measure strings
                Using oImage As New System.Drawing.Bitmap(500, 500)
                Using oGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(oImage)
                Dim oFont As System.Drawing.Font = Me.grid.Cols(1).Style.Font
                Dim dWidthMax As Double = 0
                For Each qpltmp As QueryParameter In mvarQueryParameters
                    ' Each name is measured in column 1's font, wrapping at 1000 pixels. Every
                    ' parameter is measured, hidden ones included, so a long hidden name can widen
                    ' the column.
                    Dim oSizeF As System.Drawing.SizeF = oGraphics.MeasureString(qpltmp.MdxParameterName, oFont, 1000)
                    If oSizeF.Width > dWidthMax Then
                        dWidthMax = oSizeF.Width
                    End If
                Next qpltmp
                ' Convert.ToInt32 rounds to the nearest integer, with ties going to even, and 5
                ' pixels of padding are added; the result is then raised to at least 40. Example:
                ' a widest width of 123.4 gives 123 + 5 = 128, while 20.0 gives 25, which is
                ' raised to 40.
                Me.grid.Cols(1).Width = Convert.ToInt32(dWidthMax) + 5
                If Me.grid.Cols(1).Width < 40 Then Me.grid.Cols(1).Width = 40
                End Using
                End Using
            Catch ex As Exception
                MessageBox.Show("2", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Try
                ' The handler is attached after binding, so selection changes made during binding
                ' never reach it. Each call of this method subscribes again, so a second call
                ' would make the handler run twice per change.
                AddHandler Me.grid.AfterSelChange, AddressOf Me.grid_AfterSelChange

                ' Calls the handler once by hand with the grid's current selection, so whatever it
                ' derives from the selection is in place before the user clicks. This is skipped
                ' when there are no visible rows.
                If Me.dataSource.Count > 0 Then
                    ' simulate AfterSelChange event
                    Me.grid_AfterSelChange(Me.grid, New RangeEventArgs(Nothing, Me.grid.Selection))
                End If

                If Me.mvarQueryParameters.Count > 0 AndAlso Me.mvarQueryParameters.Item(0).IsExecuted Then
                    Dim i As Integer = 0
                Else
                    Dim i As Integer = 0
                End If

                ' The dialog opens on the first tab. KeyPreview lets the form see key presses
                ' before the focused control does.
                Me.tabMain.SelectedPageIndex = 0

                Me.KeyPreview = True

                Me.MdxQueryEditor.IsReadOnly = True
            Catch errI
                MessageBox.Show("3", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Repeats the non-RAG branch of InitialiseControlState step for step, including the caption
    ''' caching, the early exit on a lost connection and the three numbered error boxes. Both modes
    ''' behave alike only while the two are edited together.
    ''' </summary>
    Private Sub InitialiseControlStateRAG()
        Me.MdxQueryEditor.MdxCommand = Me.DefaultMdx

        Me.tpParameters.BackColor = Color.LightSteelBlue

        If mvarCulture Is Nothing Then
            mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
        End If

        ' set the resource manager to the current culture
        My.Resources.CubePlayerLocalization.Culture = mvarCulture

        ' set the local variables to the current localization (mvarCulture)
        ResetLocalization()

        ' Emptied here as in the normal path; InitialiseCurrentMdx below fills it again.
        Me.mvarQueryParameters.Parent.ParemeterisedMdxCommand = ""

        Dim dp As GarroTix.Utility.Documents.Parameters.DocumentParameter
        For Each qp As QueryParameter In mvarQueryParameters
            If Not qp.IsHidden Then

                ' As in the normal path, a changed value is shown and flagged included, and the
                ' test at the next If is its exact opposite.
                If qp.MdxParameterCurrentValue <> qp.MdxParameterDefaultValue Then
                    dp = New GarroTix.Utility.Documents.Parameters.DocumentParameter(qp.MdxParameterName, qp.MdxParameterCurrentValue, True)
                    qp.MdxParameterIsIncluded = True
                Else
                    dp = New GarroTix.Utility.Documents.Parameters.DocumentParameter(qp.MdxParameterName, qp.MdxParameterDefaultValue, True)
                End If

                If qp.MdxParameterCurrentValue = qp.MdxParameterDefaultValue Then
                    If Not String.IsNullOrEmpty(qp.Caption) Then
                        dp.Value.DisplayValue = qp.Caption

                    ElseIf String.IsNullOrEmpty(qp.DefaultCaption) Then
                        ' Display-name parameters use the default value itself as the caption;
                        ' every other type asks the server.
                        If qp.MdxParameterItemType = QueryParameterItemTypeEnumeration.IT_MemberPropertyDisplayName Then
                            qp.DefaultCaption = qp.MdxParameterDefaultValue
                        Else
                            qp.DefaultCaption = Me.GetStringCaption(qp)
                            If qp.DefaultCaption = ErrorMessage_NoConnectionForGetCaption Then
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00050_CANNOT_CONNECT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

                                ' Leaving here skips InitialiseCurrentMdx, grid binding and
                                ' handler wiring for this opening.
                                Exit Sub
                            End If
                        End If
                        dp.Value.DisplayValue = qp.DefaultCaption

                    Else
                        dp.Value.DisplayValue = qp.DefaultCaption
                    End If
                Else
                    If String.IsNullOrEmpty(qp.CurrentCaption) Then
                        qp.CurrentCaption = Me.GetStringCaption(qp)
                    End If
                    If qp.CurrentCaption = ErrorMessage_NoConnectionForGetCaption Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00050_CANNOT_CONNECT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Cleared so the lookup is retried next time; the row falls back to the
                        ' raw value.
                        qp.CurrentCaption = Nothing
                        dp.Value.DisplayValue = qp.MdxParameterCurrentValue
                    Else
                        dp.Value.DisplayValue = qp.CurrentCaption
                    End If
                End If

                Me.dataSource.Add(dp)
            End If
        Next

        ' set the Query Parameters Mdx Command (ParemeterisedMdxCommand)
        ' by propagating the original Mdx from the Task Pane selection
        Me.InitialiseCurrentMdx()


        ' set-up data source
        Dim style As C1.Win.C1FlexGrid.CellStyle
        Dim styleFixedRow As C1.Win.C1FlexGrid.CellStyle
        Dim styleFixedCol As C1.Win.C1FlexGrid.CellStyle
        Dim styleXAxisCol As C1.Win.C1FlexGrid.CellStyle

        Try
            ' Binding comes first so that the "Value" column exists for the lines that follow.
            Me.binder.DataSource = Me.dataSource
            Me.grid.DataSource = Me.binder

            Me.grid.Cols("Value").DataType = GetType(GarroTix.Utility.Documents.Parameters.DocumentParameter)

            Me.grid.Cols("Value").StyleDisplay.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            Me.grid.Cols("Value").TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

            ' set basic styles
            Me.grid.Styles.Normal.Border.Direction = BorderDirEnum.Horizontal
            Me.grid.Styles.Normal.Border.Width = 2

            Me.grid.Styles.Highlight.BackColor = Color.FromArgb(50, 255, 255, 0)
            Me.grid.Styles.Highlight.Border.Direction = BorderDirEnum.Horizontal
            Me.grid.Styles.Highlight.Border.Color = Color.FromArgb(140, 255, 200, 0)
            Me.grid.Styles.Highlight.Border.Width = 3
            Me.grid.Styles.Highlight.ForeColor = Me.grid.Styles.Normal.ForeColor

            ' highlight current cell using current style
            Me.grid.Styles.Focus.ParseString(Me.grid.Styles.Highlight.BuildString)
            Me.grid.Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)

            'FixedRow
            styleFixedRow = Me.grid.Styles.Add("FixedRow")
            styleFixedRow.Font = New System.Drawing.Font(Me.grid.Font, FontStyle.Regular)
            styleFixedRow.BackColor = Color.DarkBlue
            styleFixedRow.ForeColor = Color.White
            styleFixedRow.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

            'FixedCol
            styleFixedCol = Me.grid.Styles.Add("FixedCol")
            styleFixedCol.Font = New System.Drawing.Font(Me.grid.Font, FontStyle.Regular)
            styleFixedCol.BackColor = Color.DarkBlue
            styleFixedCol.ForeColor = Color.White
            styleFixedCol.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

            'fixedCol Style
            styleXAxisCol = Me.grid.Styles.Add("XAxisCol")
            styleXAxisCol.Font = New System.Drawing.Font(Me.grid.Font, FontStyle.Regular)
            styleXAxisCol.BackColor = Color.White
            styleXAxisCol.ForeColor = Color.Black
            styleXAxisCol.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

            'Selected Items
            style = Me.grid.Styles.Add("SelectStyle", styleFixedRow)
            style.BackColor = Color.Honeydew

            'assign fixed styles
            Me.grid.Rows(0).Style = styleFixedRow
            Me.grid.Cols(0).Style = styleFixedCol
            Me.grid.Cols(1).Style = styleXAxisCol

            'autosize rows
            Me.grid.AutoSizeRows()
        Catch err As System.Exception
            MessageBox.Show("1", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            'image/graphics to measure strings
            Using oImage As New System.Drawing.Bitmap(500, 500)
            Using oGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(oImage)
            Dim oFont As System.Drawing.Font = Me.grid.Cols(1).Style.Font
            Dim dWidthMax As Double = 0
            For Each qpltmp As QueryParameter In mvarQueryParameters
                ' Hidden parameters are measured here too, the same as in the normal path.
                Dim oSizeF As System.Drawing.SizeF = oGraphics.MeasureString(qpltmp.MdxParameterName, oFont, 1000)
                If oSizeF.Width > dWidthMax Then
                    dWidthMax = oSizeF.Width
                End If
            Next qpltmp
            ' Same sizing rule as the normal path: the rounded width plus 5, and never less than
            ' 40.
            Me.grid.Cols(1).Width = Convert.ToInt32(dWidthMax) + 5
            If Me.grid.Cols(1).Width < 40 Then Me.grid.Cols(1).Width = 40
            End Using
            End Using
        Catch ex As System.Exception
            MessageBox.Show("2", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            ' Subscribes on every call, the same as in the normal path.
            AddHandler Me.grid.AfterSelChange, AddressOf Me.grid_AfterSelChange

            If Me.dataSource.Count > 0 Then
                ' simulate AfterSelChange event
                Me.grid_AfterSelChange(Me.grid, New RangeEventArgs(Nothing, Me.grid.Selection))
            End If

            If Me.mvarQueryParameters.Count > 0 AndAlso Me.mvarQueryParameters.Item(0).IsExecuted Then
                Dim i As Integer = 0
            Else
                Dim i As Integer = 0
            End If

            Me.tabMain.SelectedPageIndex = 0

            Me.KeyPreview = True

            Me.MdxQueryEditor.IsReadOnly = True
        Catch err As System.Exception
            MessageBox.Show("3", "CP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' The optional ByRef list is handed to both parent calls, so anything they place in it reaches
    ''' the caller; the calls in this file pass nothing. The first block runs only while firstPass
    ''' is set and clears it at the end, so later calls skip straight to the hidden-parameter step
    ''' and the rebuild.
    ''' </summary>
    Private Sub InitialiseCurrentMdx(Optional ByRef MyWithMembers As System.Collections.ArrayList = Nothing)
        If Me.firstPass Then
            ' this code only fires the first time the pane is opened.
            Me.mvarQueryParameters.Parent.InitialiseCurrentMdx_SecureParameters(MyWithMembers)

            ' store the original default values so that the parameters can be initialised to
            ' native at the start of each session.
            Dim st As String
            ' OriginalDefaultValue is captured only on the first pass, so later changes to
            ' MdxParameterDefaultValue never overwrite this snapshot.
            For Each qp As QueryParameter In mvarQueryParameters
                st = qp.ReplacementDefaultValue
                qp.OriginalDefaultValue = qp.MdxParameterDefaultValue
            Next
            Me.firstPass = False
        End If

        ' Runs on every call and before the parent rebuild, so the parent always sees the
        ' collection after hidden parameters have been processed.
        Me.ReplaceHiddenParams(mvarQueryParameters)
        Me.mvarQueryParameters.Parent.InitialiseCurrentMdx(MyWithMembers)
    End Sub

    ''' <summary>
    ''' Fills the detail text boxes from Me.QueryParameter, and leaves them untouched when it is
    ''' Nothing. The labels are fixed English strings rather than localized resources. An enum value
    ''' not listed in a Select Case leaves that box holding the text of the parameter shown before.
    ''' </summary>
    Private Sub InitialiseSelectedItem()
        If Not Me.QueryParameter Is Nothing Then
            ' Mdx Parameter Substitution Mode (how to replace the value in the Mdx)
            Select Case Me.QueryParameter.MdxParameterSubstitutionMode
                Case QueryParameterSubstitutionModeEnumeration.SM_ReplaceThisValueOnly
                    Me.txtSubstitutionMode.Text = "Replace this instance only"
                Case QueryParameterSubstitutionModeEnumeration.SM_ReplaceAllValues
                    Me.txtSubstitutionMode.Text = "Replace all instances"
                Case QueryParameterSubstitutionModeEnumeration.SM_SelectFromPredefinedList
                    Me.txtSubstitutionMode.Text = "Select from the predefined list"
                Case QueryParameterSubstitutionModeEnumeration.SM_BuildListFromTheQuery
                    Me.txtSubstitutionMode.Text = "Build the list from the MDX query"
            End Select

            ' Data Type of the MDX Parameter
            Select Case Me.QueryParameter.MdxParameterType
                Case QueryParameterTypeEnumeration.PT_RealNumber
                    Me.txtDataType.Text = "Real number"
                Case QueryParameterTypeEnumeration.PT_Number
                    Me.txtDataType.Text = "Number"
                Case QueryParameterTypeEnumeration.PT_Integer
                    Me.txtDataType.Text = "Integer or long number"
                Case QueryParameterTypeEnumeration.PT_String
                    Me.txtDataType.Text = "String expression"
            End Select

            ' Item type of the MDX Parameter
            Select Case Me.QueryParameter.MdxParameterItemType
                Case QueryParameterItemTypeEnumeration.IT_ChildMemberUniqueName
                    Me.txtItemType.Text = "Child member unique name"
                Case QueryParameterItemTypeEnumeration.IT_CubeName
                    Me.txtItemType.Text = "OLAP cube name"
                Case QueryParameterItemTypeEnumeration.IT_DatabaseName
                    Me.txtItemType.Text = "OLAP database name"
                Case QueryParameterItemTypeEnumeration.IT_DimensionUniqueName
                    Me.txtItemType.Text = "Dimension unique name"
                Case QueryParameterItemTypeEnumeration.IT_FunctionName
                    Me.txtItemType.Text = "Function name"
                Case QueryParameterItemTypeEnumeration.IT_HierarchyUniqueName
                    Me.txtItemType.Text = "Hierarchy unique name"
                Case QueryParameterItemTypeEnumeration.IT_LevelUniqueName
                    Me.txtItemType.Text = "Level unique name"
                Case QueryParameterItemTypeEnumeration.IT_MeasureUniqueName
                    Me.txtItemType.Text = "Measure unique name"
                Case QueryParameterItemTypeEnumeration.IT_MemberPropertyUniqueName
                    Me.txtItemType.Text = "Member property unique name"
                Case QueryParameterItemTypeEnumeration.IT_MemberPropertyDisplayName
                    Me.txtItemType.Text = "Member property display name"
                Case QueryParameterItemTypeEnumeration.IT_MemberUniqueName
                    Me.txtItemType.Text = "Member unique name"
                Case QueryParameterItemTypeEnumeration.IT_ServerName
                    Me.txtItemType.Text = "OLAP server name"
                Case QueryParameterItemTypeEnumeration.IT_ServerDefinedSetUniqueName
                    Me.txtItemType.Text = "Server-defined set unique name"
                ' A user-defined expression gets the same label, "String expression", as the
                ' PT_String data type above.
                Case QueryParameterItemTypeEnumeration.IT_UserDefinedExpression
                    Me.txtItemType.Text = "String expression"
            End Select

            ' Original Default Parameter Value
            Me.txtDefaultValue.Text = Me.QueryParameter.MdxParameterDefaultValue

            ' Current Parameter Value
            Me.txtCurrentValue.Text = Me.QueryParameter.MdxParameterCurrentValue

            ' Parameter description
            Me.txtDescription.Text = Me.QueryParameter.MdxParameterDescription
        End If
    End Sub

    ''' <summary>
    ''' Only the parent's MDX is reset here; captions, include flags and the rows in dataSource are
    ''' left as they are.
    ''' </summary>
    Private Sub ResetCurrentMdx()
        ' set the MDX for the Query Parameters component to the original value
        ' when the parameters pane was first opened
        Me.mvarQueryParameters.Parent.ResetCurrentMdx()
    End Sub

#End Region

End Class
