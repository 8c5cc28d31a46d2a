' Exports the current cube query of this form to a report server as a report definition.
' OnExportToReportingServices builds the definition in memory with an XmlTextWriter. It writes a
' data source from the selected cube's connection string, a data set holding the MDX from
' QueryTableResult, and one field per axis level and per measure. It then adds a matrix grouped by
' those levels and, when the graph panel is shown, a chart over the same fields. The level and
' field names collected while writing the fields are reused by every later grouping, so their
' order and text must stay in step. The finished bytes are saved as an .xml file in a fresh folder
' under the mail directory and are then uploaded with CreateReport to the server, folder and name
' the user picks in a dialog.
Imports System.Text

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.ReportingServices.ReportingServices2005
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.MSOlapDispatcher
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTix.Utility.Documents
Imports GarroTix.Utility.Files

Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd

Imports System.IO
Imports System.Xml
Imports System.Net.NetworkInformation

Imports GarroTix.ReportingServices

Imports System.Runtime.Remoting



Imports System.ServiceProcess

Imports System.DirectoryServices


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
    Implements ISavableDocument


#Region "Export to Report Services"
    ''' <summary>
    ''' Builds the whole report in one pass and then saves and uploads it. Failures while building,
    ''' writing the file or running the dialog are caught by the outer Try and shown in a message
    ''' box. Failures during the upload are caught by an inner Try, so execution still reaches the
    ''' line that closes the memory stream.
    ''' </summary>
    Friend Sub OnExportToReportingServices()
        Try
            ' Only a form whose Tag is exactly a QueryDesigner is exported, because the GetType
            ' comparison rejects subclasses as well as other tag types. Return leaves the Sub at
            ' once, so the cursor reset at the end is not reached on these two paths.
            If Tag Is Nothing Then Return
            If Not Tag.GetType Is GetType(QueryDesigner) Then
                Return
            End If

            Dim QueryMdx As String = ""
            Dim FontSize As String = ""

            ' GetReportServiceMdx fills these two lists with the column-axis and row-axis pieces
            ' of the query. Each piece is later split into level unique names, and each level
            ' becomes one field.
            Dim QueryDataColumnsMdx As New Strings.CPStrings
            Dim QueryRowMdx As New Strings.CPStrings

            Dim QueryMdxDoc As String = ""

            Dim ColumnDocFilter As String = ""
            Dim RowDocFilter As String = ""

            ' These four lists form two parallel pairs. RowNames and RowCaptions receive the
            ' levels found in the column pieces and later drive the matrix ColumnGroupings and the
            ' chart CategoryGroupings. ColumnNames and ColumnCaptions receive the row-piece levels
            ' and drive RowGroupings and the chart SeriesGroupings. In each pair, the Names entry
            ' is a field name, and the Captions entry at the same index is the level unique name
            ' used to look that level up again.
            Dim RowNames As New Strings.CPStrings
            Dim ColumnNames As Strings.CPStrings = New Strings.CPStrings
            Dim RowCaptions As Strings.CPStrings = New Strings.CPStrings
            Dim ColumnCaptions As Strings.CPStrings = New Strings.CPStrings

            ' An empty MDX string means there is nothing to export. Exit Try jumps past the outer
            ' handler, so unlike the Return above it still reaches the cursor reset at the end.
            QueryMdx = QueryTableResult.GetReportServiceMdx(QueryDataColumnsMdx, QueryRowMdx)

            If QueryMdx = "" Then Exit Try

            ' Each of the three grid styles is read from the result grid by name. When the grid
            ' lacks one, it is added to the grid's style collection with defaults built from the
            ' grid font and system colours. The added style then stays in the grid and is found by
            ' name on later exports.
            Dim RowHeaderStyle As C1.Win.C1FlexGrid.CellStyle
            If CubePlayerResultsTableSource.GridQueryControl.Styles("TableRowHeaderStyle") Is Nothing Then
                RowHeaderStyle = CubePlayerResultsTableSource.GridQueryControl.Styles.Add("TableRowHeaderStyle")
                ' The header font copies the grid font's family and size but forces the Regular
                ' style, so bold or italic on the grid font is dropped.
                RowHeaderStyle.Font = New Font(CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                RowHeaderStyle.BackColor = System.Drawing.SystemColors.ControlLight
                RowHeaderStyle.ForeColor = System.Drawing.SystemColors.ControlText
                ' Row header text is centred here, column header text is left-aligned and data is
                ' right-aligned. These alignments matter only in the grid, because the report
                ' textboxes set their own TextAlign or VerticalAlign.
                RowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                RowHeaderStyle.Border.Color = System.Drawing.SystemColors.Control
            Else
                RowHeaderStyle = CubePlayerResultsTableSource.GridQueryControl.Styles("TableRowHeaderStyle")
            End If

            Dim ColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle
            If CubePlayerResultsTableSource.GridQueryControl.Styles("TableColumnHeaderStyle") Is Nothing Then
                ColumnHeaderStyle = CubePlayerResultsTableSource.GridQueryControl.Styles.Add("TableColumnHeaderStyle")
                ColumnHeaderStyle.Font = New Font(CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                ColumnHeaderStyle.BackColor = System.Drawing.SystemColors.ControlLight
                ColumnHeaderStyle.ForeColor = System.Drawing.SystemColors.ControlText
                ColumnHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                ColumnHeaderStyle.Border.Color = System.Drawing.SystemColors.Control
            Else
                ColumnHeaderStyle = CubePlayerResultsTableSource.GridQueryControl.Styles("TableColumnHeaderStyle")
            End If

            ' DataStyle supplies the font, colours and border of every matrix data cell. Together
            ' with ColumnHeaderStyle, it also decides the height of each matrix row.
            Dim DataStyle As C1.Win.C1FlexGrid.CellStyle
            If CubePlayerResultsTableSource.GridQueryControl.Styles("DataStyle") Is Nothing Then
                DataStyle = CubePlayerResultsTableSource.GridQueryControl.Styles.Add("DataStyle")
                DataStyle.Font = New Font(CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                DataStyle.BackColor = Color.White
                DataStyle.ForeColor = System.Drawing.SystemColors.ControlText
                DataStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                DataStyle.Border.Color = System.Drawing.SystemColors.Control
            Else
                DataStyle = CubePlayerResultsTableSource.GridQueryControl.Styles("DataStyle")
            End If

            ' FontSize is the grid font size as formatted by GetFontSize. It is used only for the
            ' corner textbox and for the empty filler row written when the query has no row
            ' levels; every other textbox formats its own style's font.
            FontSize = GetFontSize(CubePlayerResultsTableSource.GridQueryControl.Font)

            ' The whole report definition is built in this MemoryStream. Its bytes are later
            ' written to the saved file and passed as an array to CreateReport, and the stream is
            ' closed only after the upload attempt.
            Dim s As New MemoryStream
            Dim xtwSource As New XmlTextWriter(s, Nothing)

            With xtwSource
                .Formatting = Formatting.Indented

                ' The XML declaration is written by hand as a processing instruction so that it
                ' names utf-8; the writer itself was created without an explicit encoding.
                .WriteProcessingInstruction("xml", "version=""1.0"" encoding=""utf-8""")

                .WriteStartElement("Report")

                ' Both namespace values come from FormMain.MainForm. The element names written
                ' below must belong to whatever report schema those namespaces identify.
                .WriteAttributeString("xmlns", FormMain.MainForm.Reportxmlns)
                .WriteAttributeString("xmlns:rd", FormMain.MainForm.Reportxmlns_rd)

                ' The page geometry is fixed: a 21 cm by 29.7 cm page with 1 cm margins on every
                ' side. That leaves 21 - 1 - 1 = 19 cm of usable width, which is the width later
                ' given to both the matrix and the chart.
                .WriteElementString("PageWidth", "21cm")
                .WriteElementString("PageHeight", "29.7cm")
                .WriteElementString("InteractiveHeight", "27.7cm")
                .WriteElementString("TopMargin", "1cm")
                .WriteElementString("BottomMargin", "1cm")
                .WriteElementString("LeftMargin", "1cm")
                .WriteElementString("RightMargin", "1cm")

                ' =User.Language is an expression, so the report language follows whoever views
                ' the report rather than a culture fixed at export time.
                .WriteElementString("Language", "=User.Language")

                .WriteElementString("Width", "21cm")

                ' A single data source named DS1 is declared, and the data set's DataSourceName
                ' below must repeat this exact name. It uses the OLEDB provider with the
                ' connection string of the selected cube's database and with IntegratedSecurity
                ' set to true.
                .WriteStartElement("DataSources")

                .WriteStartElement("DataSource")

                .WriteAttributeString("Name", "DS1")

                .WriteStartElement("ConnectionProperties")

                .WriteElementString("DataProvider", "OLEDB")
                .WriteElementString("ConnectString", QueryTableResult.SelectedCube.Database.ConnectionString)
                .WriteElementString("IntegratedSecurity", "true")

                .WriteEndElement()

                .WriteEndElement()

                .WriteEndElement()

                ' A single data set, Set1, carries the exported MDX as its command text. The
                ' matrix and the chart both bind to it by this name.
                .WriteStartElement("DataSets")

                .WriteStartElement("DataSet")

                .WriteAttributeString("Name", "Set1")

                .WriteStartElement("Query")

                .WriteElementString("CommandText", QueryMdx)
                .WriteElementString("DataSourceName", "DS1")

                .WriteEndElement()

                ' Fields are written in three groups: levels from the column pieces, then levels
                ' from the row pieces, then the measures. A level that LevelFromUniqueName cannot
                ' find in the cube is skipped, so no field, grouping or chart entry is produced
                ' for it.
                .WriteStartElement("Fields")

                If QueryDataColumnsMdx.Count > 0 Then
                    For intLoopCounter As Integer = 0 To QueryDataColumnsMdx.Count - 1

                        Dim ColumnLevels As New Strings.CPStrings

                        ' One column piece can yield several levels, and each level found becomes
                        ' its own field in the order ExtractColumnLevels returns them.
                        QueryTableResult.ExtractColumnLevels(QueryDataColumnsMdx(intLoopCounter), ColumnLevels, False, True)

                        If ColumnLevels.Count > 0 Then
                            For intColumnLevel As Integer = 0 To ColumnLevels.Count - 1
                                Dim ColumnCurrentLevel As Server.Level = Nothing
                                ColumnCurrentLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(ColumnLevels(intColumnLevel))
                                If Not ColumnCurrentLevel Is Nothing Then
                                    .WriteStartElement("Field")
                                    Dim strField As String = ""
                                    ' The field name includes the hierarchy only when the
                                    ' hierarchy's unique name differs from the dimension's. With
                                    ' dimension Time, hierarchy Fiscal and level caption Year, the
                                    ' name is GetValidName of Time_Fiscal_Year. With a hierarchy
                                    ' whose unique name equals the dimension's, it is GetValidName
                                    ' of Time_Year. Every later =Fields!name.Value reference uses
                                    ' this exact text.
                                    If ColumnCurrentLevel.Heirarchy.UniqueName <> ColumnCurrentLevel.Dimension.UniqueName Then
                                        strField = GetValidName(CType(ColumnCurrentLevel.Dimension, Server.Dimension).Name & "_" & CType(ColumnCurrentLevel.Heirarchy, Server.Heirarchy).Name & "_" & CType(ColumnCurrentLevel, Server.Level).Caption)
                                    Else
                                        strField = GetValidName(CType(ColumnCurrentLevel.Dimension, Server.Dimension).Name & "_" & CType(ColumnCurrentLevel, Server.Level).Caption)
                                    End If
                                    .WriteAttributeString("Name", strField)
                                    ' The data field is the level unique name with
                                    ' .[MEMBER_CAPTION] appended, for example
                                    ' [Time].[Year].[MEMBER_CAPTION]. The matrix headers and
                                    ' groups therefore work on member captions.
                                    .WriteElementString("DataField", CType(ColumnCurrentLevel, Server.Level).UniqueName & ".[MEMBER_CAPTION]")
                                    .WriteEndElement()

                                    ' The field name and the level unique name are appended
                                    ' together so both lists keep the same index. Column-piece
                                    ' levels are stored in the Row lists, which feed the matrix
                                    ' ColumnGroupings further down.
                                    RowNames.Add(strField)
                                    RowCaptions.Add(ColumnLevels(intColumnLevel))
                                End If
                            Next
                        End If
                    Next
                End If

                If QueryRowMdx.Count > 0 Then
                    For intLoopCounter As Integer = 0 To QueryRowMdx.Count - 1

                        Dim RowLevels As New Strings.CPStrings

                        ' Row pieces are handled exactly like column pieces, with the same naming
                        ' rule and data field form, but their levels are stored in ColumnNames and
                        ' ColumnCaptions.
                        QueryTableResult.ExtractRowLevels(QueryRowMdx(intLoopCounter), RowLevels, False, True)

                        If RowLevels.Count > 0 Then
                            For intRowLevel As Integer = 0 To RowLevels.Count - 1
                                Dim RowCurrentLevel As Server.Level = Nothing
                                RowCurrentLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(RowLevels(intRowLevel))

                                If Not RowCurrentLevel Is Nothing Then
                                    .WriteStartElement("Field")

                                    Dim strField As String = ""

                                    If RowCurrentLevel.Heirarchy.UniqueName <> RowCurrentLevel.Dimension.UniqueName Then
                                        strField = GetValidName(CType(RowCurrentLevel.Dimension, Server.Dimension).Name & "_" & CType(RowCurrentLevel.Heirarchy, Server.Heirarchy).Name & "_" & CType(RowCurrentLevel, Server.Level).Caption)
                                    Else
                                        strField = GetValidName(CType(RowCurrentLevel.Dimension, Server.Dimension).Name & "_" & CType(RowCurrentLevel, Server.Level).Caption)
                                    End If

                                    .WriteAttributeString("Name", strField)

                                    .WriteElementString("DataField", CType(RowCurrentLevel, Server.Level).UniqueName & ".[MEMBER_CAPTION]")

                                    .WriteEndElement()

                                    ' Appending both entries together keeps ColumnNames and
                                    ' ColumnCaptions index-aligned for the RowGroupings and
                                    ' SeriesGroupings loops.
                                    ColumnNames.Add(strField)
                                    ColumnCaptions.Add(RowLevels(intRowLevel))
                                End If
                            Next
                        End If
                    Next
                End If

                ' Every measure becomes a field named by GetValidName of its caption, with its
                ' measure name as the data field. The matrix cells and headers rebuild the same
                ' name from MeasureCaption. Two measures whose captions map to the same valid name
                ' would therefore write two fields with one name.
                If QueryTableResult.QueryMeasures.Count > 0 Then
                    For Each ColumnMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                        .WriteStartElement("Field")

                        .WriteAttributeString("Name", GetValidName(ColumnMeasure.MeasureCaption))

                        ' rd:TypeName is System.Object for every measure, so no value type is
                        ' fixed here. Numeric treatment is instead decided per cell from
                        ' IsNumeric.
                        .WriteElementString("rd:TypeName", "System.Object")

                        .WriteElementString("DataField", ColumnMeasure.MeasureName)

                        .WriteEndElement()
                    Next
                End If

                .WriteEndElement()

                .WriteEndElement()

                .WriteEndElement()

                ' The body holds one matrix, M1, placed at the top left, 19 cm wide and bound to
                ' Set1. The chart, when present, follows it at 4 cm from the top.
                .WriteStartElement("Body")

                .WriteElementString("Height", "6cm")

                .WriteStartElement("ReportItems")

                .WriteStartElement("Matrix")

                .WriteAttributeString("Name", "M1")

                .WriteStartElement("Style")

                .WriteStartElement("BorderColor")

                .WriteElementString("Default", "LightGrey")

                .WriteEndElement()

                .WriteStartElement("BorderStyle")

                .WriteElementString("Default", "Solid")

                .WriteEndElement()

                .WriteEndElement()

                .WriteElementString("Left", "0cm")
                .WriteElementString("Top", "0cm")
                .WriteElementString("Width", "19cm")
                .WriteElementString("Height", "3cm")
                .WriteElementString("DataSetName", "Set1")

                ' The corner cell above the row headers is an empty textbox. It uses the grid font
                ' family and FontSize, the row header border colour and the row header background
                ' colour.
                .WriteStartElement("Corner")

                .WriteStartElement("ReportItems")

                .WriteStartElement("Textbox")

                .WriteAttributeString("Name", "CornerCaption")

                .WriteElementString("CanGrow", "true")
                .WriteElementString("Value", "")

                .WriteStartElement("Style")

                .WriteElementString("FontFamily", CubePlayerResultsTableSource.GridQueryControl.Font.FontFamily.Name)
                .WriteElementString("FontSize", FontSize)

                .WriteStartElement("BorderColor")
                .WriteElementString("Default", GetHTMLColor(RowHeaderStyle.Border.Color))
                .WriteEndElement()

                .WriteStartElement("BorderStyle")
                .WriteElementString("Default", "Solid")
                .WriteEndElement()

                .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor())

                .WriteEndElement()

                .WriteEndElement()

                .WriteEndElement()

                .WriteEndElement()

                ' With MeasuresAxisPosition 0, each measure gets its own 3 cm column, so three
                ' measures give three MatrixColumn entries. For any other position, a single 3 cm
                ' column is written, since the measures are then laid out as rows.
                .WriteStartElement("MatrixColumns")

                If QueryTableResult.MeasuresAxisPosition = 0 Then
                    For intLoopCurrentMeasure As Integer = 0 To QueryTableResult.QueryMeasures.Count - 1
                        .WriteStartElement("MatrixColumn")

                        .WriteElementString("Width", "3cm")

                        .WriteEndElement()
                    Next
                Else

                    .WriteStartElement("MatrixColumn")

                    .WriteElementString("Width", "3cm")

                    .WriteEndElement()

                End If

                .WriteEndElement()

                .WriteStartElement("MatrixRows")

                ' MatrixRows mirrors the column choice. Position 0 writes one row whose cells hold
                ' every measure side by side. Position 1 writes one row per measure, each with a
                ' single cell. Any other value leaves MatrixRows empty.
                Select Case QueryTableResult.MeasuresAxisPosition
                    Case Is = 0
                        .WriteStartElement("MatrixRow")

                        ' When there are row levels, the row height is the larger of the data and
                        ' column-header font heights; otherwise it is the data font height. For
                        ' example, a data height of 13 and a header height of 15 gives the
                        ' header's height. Equal heights fall into the first branch and use the
                        ' data font.
                        If ColumnNames.Count > 0 Then
                            If DataStyle.Font.Height = ColumnHeaderStyle.Font.Height Then
                                .WriteElementString("Height", GetFontHeight(DataStyle.Font))
                            ElseIf DataStyle.Font.Height > ColumnHeaderStyle.Font.Height Then
                                .WriteElementString("Height", GetFontHeight(DataStyle.Font))
                            Else
                                .WriteElementString("Height", GetFontHeight(ColumnHeaderStyle.Font))
                            End If
                        Else
                            .WriteElementString("Height", GetFontHeight(DataStyle.Font))
                        End If

                        .WriteStartElement("MatrixCells")

                        For Each ColumnMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                            .WriteStartElement("MatrixCell")
                            .WriteStartElement("ReportItems")

                            .WriteStartElement("Textbox")

                            ' Cell textboxes are named with the measure's valid name plus _Cell.
                            ' Its header textbox uses _Caption, so the two names do not clash.
                            .WriteAttributeString("Name", GetValidName(ColumnMeasure.MeasureCaption) & "_Cell")

                            ' Numeric measures are summed over the cell's groups, and non-numeric
                            ' ones take the first value. The field reference is built from the
                            ' caption exactly as the field name was, so it points at the measure
                            ' field declared earlier.
                            If ColumnMeasure.IsNumeric Then
                                .WriteElementString("Value", "=SUM(Fields!" & GetValidName(ColumnMeasure.MeasureCaption) & ".Value)")
                            Else
                                .WriteElementString("Value", "=First(Fields!" & GetValidName(ColumnMeasure.MeasureCaption) & ".Value)")
                            End If

                            .WriteStartElement("Style")

                            .WriteElementString("FontFamily", DataStyle.Font.FontFamily.Name)
                            .WriteElementString("FontSize", GetFontSize(DataStyle.Font))

                            .WriteStartElement("BorderColor")
                            .WriteElementString("Default", GetHTMLColor(DataStyle.Border.Color))
                            .WriteEndElement()

                            .WriteElementString("BackgroundColor", GetHTMLColor(DataStyle.BackColor))

                            ' The Color element is emitted only for a non-empty fore colour,
                            ' leaving the report default otherwise. Every styled textbox below
                            ' repeats this pattern.
                            If Not IsEmptyColor(DataStyle.ForeColor) Then
                                .WriteElementString("Color", GetHTMLColor(DataStyle.ForeColor))
                            End If

                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()

                            ' In this layout, numeric cells get the format n and other cells are
                            ' right-aligned. The one-row-per-measure layout below leaves
                            ' formatting to MeasureFormat instead.
                            If ColumnMeasure.IsNumeric Then
                                .WriteElementString("Format", "n")
                            Else
                                .WriteElementString("TextAlign", "Right")
                            End If

                            .WriteEndElement()

                            .WriteElementString("CanGrow", "false")

                            .WriteEndElement()
                            .WriteEndElement()
                            .WriteEndElement()
                        Next

                        .WriteEndElement()

                        .WriteEndElement()
                    Case Is = 1

                        ' Each measure gets its own MatrixRow holding exactly one cell, matching
                        ' the single MatrixColumn written for this position.
                        For Each ColumnMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                            .WriteStartElement("MatrixRow")

                            If ColumnNames.Count > 0 Then
                                If DataStyle.Font.Height = ColumnHeaderStyle.Font.Height Then
                                    .WriteElementString("Height", GetFontHeight(DataStyle.Font))
                                ElseIf DataStyle.Font.Height > ColumnHeaderStyle.Font.Height Then
                                    .WriteElementString("Height", GetFontHeight(DataStyle.Font))
                                Else
                                    .WriteElementString("Height", GetFontHeight(ColumnHeaderStyle.Font))
                                End If
                            Else
                                .WriteElementString("Height", GetFontHeight(DataStyle.Font))
                            End If

                            .WriteStartElement("MatrixCells")

                            .WriteStartElement("MatrixCell")

                            .WriteStartElement("ReportItems")

                            .WriteStartElement("Textbox")

                            .WriteAttributeString("Name", GetValidName(ColumnMeasure.MeasureCaption) & "_Cell")

                            If ColumnMeasure.IsNumeric Then
                                .WriteElementString("Value", "=SUM(Fields!" & GetValidName(ColumnMeasure.MeasureCaption) & ".Value)")
                            Else
                                .WriteElementString("Value", "=First(Fields!" & GetValidName(ColumnMeasure.MeasureCaption) & ".Value)")
                            End If

                            .WriteStartElement("Style")

                            .WriteElementString("FontFamily", DataStyle.Font.FontFamily.Name)
                            .WriteElementString("FontSize", GetFontSize(DataStyle.Font))

                            .WriteStartElement("BorderColor")
                            .WriteElementString("Default", GetHTMLColor(DataStyle.Border.Color))
                            .WriteEndElement()

                            .WriteElementString("BackgroundColor", GetHTMLColor(DataStyle.BackColor))
                            If Not IsEmptyColor(DataStyle.ForeColor) Then
                                .WriteElementString("Color", GetHTMLColor(DataStyle.ForeColor))
                            End If

                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()

                            ' MeasureFormat writes into the Style element that is still open, so
                            ' it must run before the Style end tag that follows.
                            MeasureFormat(xtwSource, ColumnMeasure)

                            .WriteEndElement()

                            .WriteElementString("CanGrow", "false")

                            .WriteEndElement()
                            .WriteEndElement()
                            .WriteEndElement()

                            .WriteEndElement()

                            .WriteEndElement()
                        Next
                End Select
                .WriteEndElement()

                ' ColumnGroupings holds one dynamic group for each column-piece level in RowNames,
                ' in field order. When measures are on axis 0, a static group of measure headers
                ' follows them.
                .WriteStartElement("ColumnGroupings")

                If RowNames.Count > 0 Then
                    For intColumnLoop As Integer = 0 To RowNames.Count - 1
                        Dim ColumnCurrentLevel As Server.Level = Nothing
                        ' RowCaptions holds level unique names, so the level is looked up again
                        ' here. A level that cannot be found produces no column grouping, even
                        ' though its field was written.
                        ColumnCurrentLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(RowCaptions(intColumnLoop))

                        If Not ColumnCurrentLevel Is Nothing Then
                            ' For a level of type All, the header shows fixed text instead of a
                            ' field value: the caption of the hierarchy's Member when one is set,
                            ' otherwise the level caption. The grouping below still uses the field
                            ' value.
                            If ColumnCurrentLevel.LevelType = LevelTypeEnum.All Then

                                .WriteStartElement("ColumnGrouping")

                                .WriteElementString("Height", GetFontHeight(RowHeaderStyle.Font))

                                .WriteStartElement("DynamicColumns")

                                .WriteStartElement("ReportItems")

                                .WriteStartElement("Textbox")

                                ' The _Field and _Group suffixes keep the textbox and group names
                                ' distinct from the field and from each other. For example, field
                                ' Time_Year gives Time_Year_Field and Time_Year_Group.
                                .WriteAttributeString("Name", RowNames(intColumnLoop) & "_Field")

                                If Not ColumnCurrentLevel.Heirarchy.Member Is Nothing Then
                                    .WriteElementString("Value", CType(ColumnCurrentLevel.Heirarchy.Member, Server.BaseMember).MemberCaption)
                                Else
                                    .WriteElementString("Value", CType(ColumnCurrentLevel, Server.Level).Caption)
                                End If

                                .WriteElementString("CanGrow", "false")

                                .WriteStartElement("Style")

                                .WriteElementString("FontFamily", RowHeaderStyle.Font.FontFamily.Name)
                                .WriteElementString("FontSize", GetFontSize(RowHeaderStyle.Font))
                                .WriteElementString("TextAlign", "Center")

                                .WriteStartElement("BorderColor")
                                .WriteElementString("Default", GetHTMLColor(RowHeaderStyle.Border.Color))
                                .WriteEndElement()

                                .WriteStartElement("BorderStyle")
                                .WriteElementString("Default", "Solid")
                                .WriteEndElement()

                                .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor())

                                If Not IsEmptyColor(RowHeaderStyle.ForeColor) Then
                                    .WriteElementString("Color", GetHTMLColor(RowHeaderStyle.ForeColor))
                                End If

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteStartElement("Grouping")

                                .WriteAttributeString("Name", RowNames(intColumnLoop) & "_Group")

                                .WriteStartElement("GroupExpressions")

                                .WriteElementString("GroupExpression", "=Fields!" & RowNames(intColumnLoop) & ".Value")

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()
                            Else
                                ' For an ordinary level, the header textbox shows the field value
                                ' of each group, and the group expression uses that same field.
                                .WriteStartElement("ColumnGrouping")

                                .WriteElementString("Height", GetFontHeight(RowHeaderStyle.Font))

                                .WriteStartElement("DynamicColumns")

                                .WriteStartElement("ReportItems")

                                .WriteStartElement("Textbox")

                                .WriteAttributeString("Name", RowNames(intColumnLoop) & "_Field")

                                .WriteElementString("Value", "=Fields!" & RowNames(intColumnLoop) & ".Value")

                                .WriteElementString("CanGrow", "false")

                                .WriteStartElement("Style")

                                .WriteElementString("FontFamily", RowHeaderStyle.Font.FontFamily.Name)
                                .WriteElementString("FontSize", GetFontSize(RowHeaderStyle.Font))
                                .WriteElementString("TextAlign", "Center")

                                .WriteStartElement("BorderColor")
                                .WriteElementString("Default", GetHTMLColor(RowHeaderStyle.Border.Color))
                                .WriteEndElement()

                                .WriteStartElement("BorderStyle")
                                .WriteElementString("Default", "Solid")
                                .WriteEndElement()

                                .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor())

                                If Not IsEmptyColor(RowHeaderStyle.ForeColor) Then
                                    .WriteElementString("Color", GetHTMLColor(RowHeaderStyle.ForeColor))
                                End If

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteStartElement("Grouping")

                                .WriteAttributeString("Name", RowNames(intColumnLoop) & "_Group")

                                .WriteStartElement("GroupExpressions")

                                .WriteElementString("GroupExpression", "=Fields!" & RowNames(intColumnLoop) & ".Value")

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()
                            End If
                        End If
                    Next
                End If

                ' Measure headers for axis 0 form a static column group whose textboxes hold the
                ' measure captions as plain text. They are written in the same order as the matrix
                ' cells, so each header sits above its own measure.
                If QueryTableResult.MeasuresAxisPosition = 0 Then

                    .WriteStartElement("ColumnGrouping")

                    .WriteElementString("Height", GetFontHeight(RowHeaderStyle.Font))

                    .WriteStartElement("StaticColumns")

                    For Each ColumnMeasure As QueryMeasure In QueryTableResult.QueryMeasures

                        .WriteStartElement("StaticColumn")

                        .WriteStartElement("ReportItems")

                        .WriteStartElement("Textbox")

                        .WriteAttributeString("Name", GetValidName(ColumnMeasure.MeasureCaption) & "_Caption")

                        .WriteElementString("Value", ColumnMeasure.MeasureCaption)

                        .WriteStartElement("Style")

                        .WriteElementString("FontFamily", RowHeaderStyle.Font.FontFamily.Name)
                        .WriteElementString("FontSize", GetFontSize(RowHeaderStyle.Font))
                        .WriteElementString("TextAlign", "Center")

                        .WriteStartElement("BorderColor")
                        .WriteElementString("Default", GetHTMLColor(RowHeaderStyle.Border.Color))
                        .WriteEndElement()

                        .WriteStartElement("BorderStyle")
                        .WriteElementString("Default", "Solid")
                        .WriteEndElement()

                        .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor())

                        If Not IsEmptyColor(RowHeaderStyle.ForeColor) Then
                            .WriteElementString("Color", GetHTMLColor(RowHeaderStyle.ForeColor))
                        End If

                        .WriteEndElement()

                        .WriteEndElement()

                        .WriteEndElement()

                        .WriteEndElement()
                    Next

                    .WriteEndElement()

                    .WriteEndElement()

                End If

                .WriteEndElement()

                ' RowGroupings is built from the row-piece levels in ColumnNames, and its headers
                ' are styled with ColumnHeaderStyle. The column groupings above are styled with
                ' RowHeaderStyle.
                .WriteStartElement("RowGroupings")

                If ColumnNames.Count > 0 Then
                    For intRowLoop As Integer = 0 To ColumnNames.Count - 1

                        Dim RowCurrentLevel As Server.Level = Nothing
                        RowCurrentLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(ColumnCaptions(intRowLoop))

                        If Not RowCurrentLevel Is Nothing Then
                            If RowCurrentLevel.LevelType = LevelTypeEnum.All Then

                                .WriteStartElement("RowGrouping")

                                ' GetColumnWidth sizes the header column from the level. A result
                                ' of 0 falls back to 3cm; any other value is written in points, so
                                ' 85 becomes 85pt.
                                Dim ColumnWidth As Integer = GetColumnWidth(RowCurrentLevel)

                                If ColumnWidth = 0 Then
                                    .WriteElementString("Width", "3cm")
                                Else
                                    .WriteElementString("Width", ColumnWidth.ToString & "pt")
                                End If

                                .WriteStartElement("DynamicRows")

                                .WriteStartElement("ReportItems")

                                .WriteStartElement("Textbox")

                                .WriteAttributeString("Name", ColumnNames(intRowLoop) & "_Field")

                                ' A level of type All shows the hierarchy Member caption, or else
                                ' the level caption, as fixed text. Its grouping still uses the
                                ' field value.
                                If Not RowCurrentLevel.Heirarchy.Member Is Nothing Then
                                    .WriteElementString("Value", CType(RowCurrentLevel.Heirarchy.Member, Server.BaseMember).MemberCaption)
                                Else
                                    .WriteElementString("Value", CType(RowCurrentLevel, Server.Level).Caption)
                                End If

                                .WriteStartElement("Style")

                                .WriteElementString("FontFamily", ColumnHeaderStyle.Font.FontFamily.Name)
                                .WriteElementString("FontSize", GetFontSize(ColumnHeaderStyle.Font))
                                .WriteElementString("VerticalAlign", "Middle")

                                .WriteStartElement("BorderColor")
                                .WriteElementString("Default", GetHTMLColor(ColumnHeaderStyle.Border.Color))
                                .WriteEndElement()

                                .WriteStartElement("BorderStyle")
                                .WriteElementString("Default", "Solid")
                                .WriteEndElement()

                                .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor())

                                If Not IsEmptyColor(ColumnHeaderStyle.ForeColor) Then
                                    .WriteElementString("Color", GetHTMLColor(ColumnHeaderStyle.ForeColor))
                                End If

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteStartElement("Grouping")

                                .WriteAttributeString("Name", ColumnNames(intRowLoop) & "_Group")

                                .WriteStartElement("GroupExpressions")

                                .WriteElementString("GroupExpression", "=Fields!" & ColumnNames(intRowLoop) & ".Value")

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()
                            Else
                                ' An ordinary row level gets the same width rule and shows its
                                ' field value in the header for each group.
                                .WriteStartElement("RowGrouping")

                                Dim ColumnWidth As Integer = GetColumnWidth(RowCurrentLevel)

                                If ColumnWidth = 0 Then
                                    .WriteElementString("Width", "3cm")
                                Else
                                    .WriteElementString("Width", ColumnWidth.ToString & "pt")
                                End If

                                .WriteStartElement("DynamicRows")

                                .WriteStartElement("ReportItems")

                                .WriteStartElement("Textbox")

                                .WriteAttributeString("Name", ColumnNames(intRowLoop) & "_Field")

                                .WriteElementString("Value", "=Fields!" & ColumnNames(intRowLoop) & ".Value")

                                .WriteStartElement("Style")

                                .WriteElementString("FontFamily", ColumnHeaderStyle.Font.FontFamily.Name)
                                .WriteElementString("FontSize", GetFontSize(ColumnHeaderStyle.Font))
                                .WriteElementString("VerticalAlign", "Middle")

                                .WriteStartElement("BorderColor")
                                .WriteElementString("Default", GetHTMLColor(ColumnHeaderStyle.Border.Color))
                                .WriteEndElement()

                                .WriteStartElement("BorderStyle")
                                .WriteElementString("Default", "Solid")
                                .WriteEndElement()

                                .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor())

                                If Not IsEmptyColor(ColumnHeaderStyle.ForeColor) Then
                                    .WriteElementString("Color", GetHTMLColor(ColumnHeaderStyle.ForeColor))
                                End If

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteStartElement("Grouping")

                                .WriteAttributeString("Name", ColumnNames(intRowLoop) & "_Group")

                                .WriteStartElement("GroupExpressions")

                                .WriteElementString("GroupExpression", "=Fields!" & ColumnNames(intRowLoop) & ".Value")

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()
                            End If
                        End If
                    Next
                End If

                ' Measures on axis 1 get a 6 cm static row group listing their captions as row
                ' headers, in the same order as the per-measure matrix rows.
                If QueryTableResult.MeasuresAxisPosition = 1 Then
                    .WriteStartElement("RowGrouping")

                    .WriteElementString("Width", "6cm")

                    .WriteStartElement("StaticRows")

                    For Each ColumnMeasure As QueryMeasure In QueryTableResult.QueryMeasures


                        .WriteStartElement("StaticRow")

                        .WriteStartElement("ReportItems")

                        .WriteStartElement("Textbox")

                        .WriteAttributeString("Name", GetValidName(ColumnMeasure.MeasureCaption) & "_Caption")

                        .WriteElementString("Value", ColumnMeasure.MeasureCaption)

                        .WriteStartElement("Style")

                        .WriteElementString("FontFamily", ColumnHeaderStyle.Font.FontFamily.Name)
                        .WriteElementString("FontSize", GetFontSize(ColumnHeaderStyle.Font))
                        .WriteElementString("VerticalAlign", "Middle")

                        .WriteStartElement("BorderColor")
                        .WriteElementString("Default", GetHTMLColor(ColumnHeaderStyle.Border.Color))
                        .WriteEndElement()

                        .WriteStartElement("BorderStyle")
                        .WriteElementString("Default", "Solid")
                        .WriteEndElement()

                        .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor())

                        If Not IsEmptyColor(ColumnHeaderStyle.ForeColor) Then
                            .WriteElementString("Color", GetHTMLColor(ColumnHeaderStyle.ForeColor))
                        End If

                        .WriteEndElement()

                        .WriteEndElement()

                        .WriteEndElement()

                        .WriteEndElement()
                    Next

                    .WriteEndElement()

                    .WriteEndElement()
                Else
                    ' When measures are not on axis 1 and there are no row levels, this writes a
                    ' zero-width static row with an empty textbox named Group. The matrix still
                    ' gets one row grouping for its single data row.
                    If ColumnNames.Count = 0 Then

                        .WriteStartElement("RowGrouping")

                        .WriteElementString("Width", "0cm")

                        .WriteStartElement("StaticRows")

                        .WriteStartElement("StaticRow")

                        .WriteStartElement("ReportItems")

                        .WriteStartElement("Textbox")

                        .WriteAttributeString("Name", "Group")

                        .WriteElementString("Value", "")

                        .WriteStartElement("Style")

                        .WriteElementString("FontFamily", CubePlayerResultsTableSource.GridQueryControl.Font.FontFamily.Name)
                        .WriteElementString("FontSize", FontSize)
                        .WriteElementString("VerticalAlign", "Middle")

                        .WriteStartElement("BorderColor")
                        .WriteElementString("Default", "LightGrey")
                        .WriteEndElement()

                        .WriteStartElement("BorderStyle")
                        .WriteElementString("Default", "Solid")
                        .WriteEndElement()

                        .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor())

                        .WriteEndElement()

                        .WriteEndElement()

                        .WriteEndElement()

                        .WriteEndElement()

                        .WriteEndElement()

                        .WriteEndElement()
                    End If
                End If

                .WriteEndElement()

                .WriteEndElement()

                ' The chart is added only when the graph panel is shown. It binds to Set1, reuses
                ' the field names collected for the matrix and takes its title from the graph's
                ' name.
                If Me.IsGraphPanelPresent() Then

                    Dim GraphTypeName As String = "Column"
                    Dim GraphSubtypeName As String = "Plain"

                    .WriteStartElement("Chart")

                    .WriteAttributeString("Name", "C1")

                    .WriteElementString("Top", "4cm")
                    .WriteElementString("Height", "10cm")
                    .WriteElementString("Width", "19cm")

                    .WriteStartElement("Title")

                    .WriteElementString("Caption", QueryGraph2DSource.QueryGraph2DAllMember.GraphName)

                    .WriteStartElement("Style")

                    .WriteElementString("FontFamily", QueryTableSource.GridQueryControl.Font.FontFamily.Name)
                    .WriteElementString("FontWeight", "Bold")

                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteElementString("Palette", "Default")

                    .WriteElementString("DataSetName", "Set1")

                    .WriteStartElement("Style")

                    .WriteElementString("BackgroundColor", "White")

                    .WriteEndElement()

                    ' The report legend copies only the visibility of the chart control's legend.
                    ' When it is visible, it is always placed at RightCenter with a solid border.
                    If QueryGraph2DSource.Chart2DControl.Legend.Visible Then

                        .WriteStartElement("Legend")

                        .WriteElementString("Visible", "true")

                        .WriteStartElement("Style")

                        .WriteStartElement("BorderStyle")

                        .WriteElementString("Default", "Solid")

                        .WriteEndElement()

                        .WriteEndElement()

                        .WriteElementString("Position", "RightCenter")

                        .WriteEndElement()
                    Else
                        .WriteStartElement("Legend")
                        .WriteElementString("Visible", "false")
                        .WriteEndElement()
                    End If

                    ' Only the first chart group's type is read. Types with a direct counterpart
                    ' keep their name; Bar, Polar, Radar and any unlisted type become Column, and
                    ' XYPlot becomes Line.
                    Select Case QueryGraph2DSource.Chart2DControl.ChartGroups(0).ChartType
                        Case C1.Win.C1Chart.Chart2DTypeEnum.Area
                            GraphTypeName = "Area"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.Bar
                            GraphTypeName = "Column"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.Bubble
                            GraphTypeName = "Bubble"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.Candle
                            GraphTypeName = "Candle"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.Gantt
                            GraphTypeName = "Gantt"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.HiLo
                            GraphTypeName = "HiLo"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.HiLoOpenClose
                            GraphTypeName = "HiLoOpenClose"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.Histogram
                            GraphTypeName = "Histogram"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.Pie
                            GraphTypeName = "Pie"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.Polar
                            GraphTypeName = "Column"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.Radar
                            GraphTypeName = "Column"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.Step
                            GraphTypeName = "Step"
                        Case C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
                            GraphTypeName = "Line"
                        Case Else
                            GraphTypeName = "Column"
                    End Select

                    ' A stacked chart group maps to the Stacked subtype, but a Pie is forced back
                    ' to Plain afterwards.
                    If QueryGraph2DSource.Chart2DControl.ChartGroups(0).Stacked Then
                        GraphSubtypeName = "Stacked"
                    Else
                        GraphSubtypeName = "Plain"
                    End If

                    If GraphTypeName = "Pie" Then
                        GraphSubtypeName = "Plain"
                    End If

                    .WriteElementString("Type", GraphTypeName)
                    .WriteElementString("Subtype", GraphSubtypeName)

                    .WriteStartElement("ThreeDProperties")

                    ' Rotation and inclination are written only when 3D display is on, taken from
                    ' Show3DRotation and Show3DDepth. Shading and wall thickness are written every
                    ' time.
                    If CubePlayerResultsGraph2DSource.Show3D Then
                        .WriteElementString("Enabled", "true")
                        .WriteElementString("Rotation", CubePlayerResultsGraph2DSource.Show3DRotation.ToString)
                        .WriteElementString("Inclination", CubePlayerResultsGraph2DSource.Show3DDepth.ToString)
                    End If

                    .WriteElementString("Shading", "Simple")
                    .WriteElementString("WallThickness", "10")

                    .WriteEndElement()

                    .WriteStartElement("PlotArea")

                    .WriteStartElement("Style")

                    .WriteStartElement("BorderStyle")

                    .WriteElementString("Default", "Solid")

                    .WriteEndElement()

                    .WriteElementString("BackgroundColor", "LightGrey")

                    .WriteEndElement()

                    .WriteEndElement()

                    ' Both axes use fixed literal titles and a minimum of 0. The major and minor
                    ' grid lines of each axis share one switch: GridLinesAxisX for categories and
                    ' GridLinesAxisY for values. When the switch is off, ShowGridLines is simply
                    ' not written.
                    .WriteStartElement("CategoryAxis")

                    .WriteStartElement("Axis")

                    .WriteElementString("Title", "Naslov od category axis")

                    .WriteStartElement("MajorGridLines")

                    If CubePlayerResultsGraph2DSource.GridLinesAxisX Then
                        .WriteElementString("ShowGridLines", "true")
                    End If

                    .WriteStartElement("Style")
                    .WriteStartElement("BorderStyle")
                    .WriteElementString("Default", "Solid")
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteStartElement("MinorGridLines")

                    If CubePlayerResultsGraph2DSource.GridLinesAxisX Then
                        .WriteElementString("ShowGridLines", "true")
                    End If

                    .WriteStartElement("Style")
                    .WriteStartElement("BorderStyle")
                    .WriteElementString("Default", "Solid")
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteElementString("MajorTickMarks", "Outside")
                    .WriteElementString("Min", "0")
                    .WriteElementString("Visible", "true")

                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteStartElement("ValueAxis")

                    .WriteStartElement("Axis")

                    .WriteElementString("Title", "Title od value axis")

                    .WriteStartElement("MajorGridLines")

                    If CubePlayerResultsGraph2DSource.GridLinesAxisY Then
                        .WriteElementString("ShowGridLines", "true")
                    End If

                    .WriteStartElement("Style")
                    .WriteStartElement("BorderStyle")
                    .WriteElementString("Default", "Solid")
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteStartElement("MinorGridLines")

                    If CubePlayerResultsGraph2DSource.GridLinesAxisY Then
                        .WriteElementString("ShowGridLines", "true")
                    End If

                    .WriteStartElement("Style")
                    .WriteStartElement("BorderStyle")
                    .WriteElementString("Default", "Solid")
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteElementString("MajorTickMarks", "Outside")
                    .WriteElementString("Min", "0")
                    .WriteElementString("Margin", "true")
                    .WriteElementString("Visible", "true")
                    .WriteElementString("Scalar", "true")

                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteStartElement("SeriesGroupings")

                    ' Each row-piece level that can be found becomes a dynamic series, grouped and
                    ' labelled by its field value.
                    If ColumnNames.Count > 0 Then
                        For intColumnLoop As Integer = 0 To ColumnNames.Count - 1
                            Dim ColumnCurrentLevel As Server.Level = Nothing
                            ColumnCurrentLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(ColumnCaptions(intColumnLoop))

                            If Not ColumnCurrentLevel Is Nothing Then
                                .WriteStartElement("SeriesGrouping")

                                .WriteStartElement("DynamicSeries")

                                .WriteStartElement("Grouping")

                                .WriteAttributeString("Name", ColumnNames(intColumnLoop) & "ChartSeriesGroup")

                                .WriteStartElement("GroupExpressions")

                                .WriteElementString("GroupExpression", "=Fields!" & ColumnNames(intColumnLoop) & ".Value")

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteElementString("Label", "=Fields!" & ColumnNames(intColumnLoop) & ".Value")

                                .WriteEndElement()

                                .WriteEndElement()

                            End If
                        Next
                    End If

                    ' One static series labelled with the graph name is always added after any
                    ' dynamic series, even when there are none.
                    .WriteStartElement("SeriesGrouping")

                    .WriteStartElement("StaticSeries")

                    .WriteStartElement("StaticMember")

                    .WriteElementString("Label", QueryGraph2DSource.QueryGraph2DAllMember.GraphName)

                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteEndElement()

                    ' Category groupings come from the column-piece levels in RowNames, so chart
                    ' categories follow the matrix columns and series follow the matrix rows.
                    ' Their group names also end in ChartSeriesGroup.
                    .WriteStartElement("CategoryGroupings")

                    If RowNames.Count > 0 Then
                        For intColumnLoop As Integer = 0 To RowNames.Count - 1
                            Dim ColumnCurrentLevel As Server.Level = Nothing
                            ColumnCurrentLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(RowCaptions(intColumnLoop))

                            If Not ColumnCurrentLevel Is Nothing Then
                                .WriteStartElement("CategoryGrouping")

                                .WriteStartElement("DynamicCategories")

                                .WriteStartElement("Grouping")

                                .WriteAttributeString("Name", RowNames(intColumnLoop) & "ChartSeriesGroup")

                                .WriteStartElement("GroupExpressions")

                                .WriteElementString("GroupExpression", "=Fields!" & RowNames(intColumnLoop) & ".Value")

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteElementString("Label", "=Fields!" & RowNames(intColumnLoop) & ".Value")

                                .WriteEndElement()

                                .WriteEndElement()

                            End If
                        Next
                    End If

                    .WriteEndElement()

                    .WriteStartElement("ChartData")

                    .WriteStartElement("ChartSeries")

                    .WriteStartElement("DataPoints")

                    .WriteStartElement("DataPoint")

                    .WriteStartElement("DataValues")

                    .WriteStartElement("DataValue")

                    ' The single data value sums the field named by GetValidName of the graph
                    ' name. It refers to a declared field only when that name equals one of the
                    ' measure field names written earlier.
                    .WriteElementString("Value", "=Sum(Fields!" & GetValidName(QueryGraph2DSource.QueryGraph2DAllMember.GraphName) & ".Value)")

                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteElementString("DataLabel", "")

                    .WriteElementString("Marker", "")

                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteEndElement()

                End If

                .WriteEndElement()

                .WriteEndElement()

                .WriteEndElement()

                ' Flush pushes everything the writer buffered into s before its bytes are copied.
                ' The writer is not closed, since closing it would also close s, which the upload
                ' still needs.
                .Flush()

            End With

            Dim u As DirectoryInfo
            Dim fs As FileStream

            Dim strMailDirectoryPath As String = ""
            Dim strMailFilePath As String = ""
            Dim strFilename As String = ""

            ' The designer's item name is the default report name and the file name of the saved
            ' copy.
            strFilename = CType(Me.Tag, QueryDesigner).ItemName
            ' Each export gets its own folder, named by a new GUID, under the mail directory. For
            ' item Sales, the copy is Sales.xml inside that folder. If a folder with that name
            ' already exists, it is deleted with all its contents and recreated.
            strMailDirectoryPath = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)

            strMailFilePath = strMailDirectoryPath & "\" & strFilename & ".xml"

            u = New DirectoryInfo(strMailDirectoryPath)
            If u.Exists Then
                u.Delete(True)
            End If
            u.Create()

            fs = New FileStream(strMailFilePath, FileMode.Create)

            ' WriteTo copies the stream's whole buffer regardless of its current position, so no
            ' rewind is needed after writing.
            s.WriteTo(fs)

            fs.Close()

            Dim strReportLocation As String = ""
            Dim strReportServer As String = ""
            Dim boolOverwrite As Boolean

            ' The dialog is prefilled with the item name and lets the user change the name and
            ' choose server, folder and overwrite. If it is not confirmed, strReportServer stays
            ' empty and the upload below is skipped.
            Dim SaveReportDialog As New DialogExportToReportServer

            SaveReportDialog.ItemName = strFilename

            SaveReportDialog.ShowDialog(FormMain.MainForm)

            If SaveReportDialog.DialogOk Then
                strFilename = SaveReportDialog.ItemName
                strReportServer = SaveReportDialog.ItemServer
                strReportLocation = SaveReportDialog.ItemLocation

                boolOverwrite = SaveReportDialog.ChkOverwrite.Checked
            End If

            ' The dialog is closed, removed from the main form's owned forms and disposed here,
            ' whether or not it was confirmed.
            SaveReportDialog.Close()

            FormMain.MainForm.RemoveOwnedForm(SaveReportDialog)

            SaveReportDialog.Dispose()

            SaveReportDialog = Nothing

            Try
                ' A missing server or name ends only this inner block, so the memory stream is
                ' still closed afterwards.
                If strReportServer = "" Then Exit Try
                If strFilename = "" Then Exit Try

                Dim ServerToUse As ObjectModel.Server = Nothing

                ' The server is looked up by the name the dialog returned. An unknown name yields
                ' Nothing and ends the upload without a message.
                ServerToUse = FormMain.MainForm.ReportClient.Servers(strReportServer)

                If ServerToUse Is Nothing Then Exit Try

                ' A disconnected server is connected with Nothing for both arguments. If it is
                ' still not connected afterwards, nothing is uploaded and no message is shown.
                If ServerToUse.IsConnected = False Then
                    ServerToUse.Connect(Nothing, Nothing)
                End If

                If ServerToUse.IsConnected Then

                    Dim ListOfWarnings As Warning()

                    ' An empty location uploads to the root folder /. s.ToArray supplies the
                    ' complete definition bytes, independent of the stream's position.
                    If strReportLocation = "" Then
                        ListOfWarnings = ServerToUse.CreateReport(strFilename, "/", boolOverwrite, s.ToArray, Nothing)
                    Else
                        ListOfWarnings = ServerToUse.CreateReport(strFilename, strReportLocation, boolOverwrite, s.ToArray, Nothing)
                    End If

                    ' Each warning the server returns is shown in its own message box, one after
                    ' another.
                    If Not (ListOfWarnings Is Nothing) Then
                        For Each currentWarning As Warning In ListOfWarnings
                            MessageBox.Show(currentWarning.Message, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Next
                    End If

                End If
            Catch ex As Exception
                ' Upload failures are reported here, and execution then continues to close the
                ' memory stream.
                MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            s.Close()
        Catch ex As Exception
            ' Failures while building the definition, writing the file or running the dialog are
            ' shown here with the exception's source as the title.
            MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' The cursor is reset whenever the outer Try ends normally, through Exit Try or through
        ' its Catch. The two early Returns at the top skip this reset.
        FormMain.MainForm.Cursor = Cursors.Default
    End Sub
#End Region

End Class
End Namespace
