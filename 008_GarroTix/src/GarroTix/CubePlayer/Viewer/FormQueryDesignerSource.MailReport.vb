' Turns the OLAP query shown in a designer or results window into a report definition file that
' can be mailed. The instance method passes its own form and the designer tag type to the shared
' writer. The shared writer builds the whole document in memory with one XmlTextWriter: page
' settings, a single OLE DB data source and data set holding the MDX, one field per extracted
' level and per measure, a matrix, and a chart when the window has a graph panel. Level fields are
' kept in two parallel lists, field names and level unique names, which every later grouping loop
' reads by index. Only after the XML is complete is a fresh folder made under the mail directory
' and the buffer copied into it.
Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Imports GarroTix.Strings.GuidHelper
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Utilities
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Drawing.Printing

Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Forms.MSOlap80.AdomdQueryDesigner
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.KPI
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Source
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports Microsoft.AnalysisServices.AdomdClient


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
    Implements Utility.Documents.ISavableDocument

    ''' <summary>The designer's query as a report definition to mail (see the shared writer below).</summary>
    Friend Function GetMailReportFile(ByRef MyItemName As String) As String
        ' Passes this form as the window and the designer's tag type as the required tag type. The
        ' shared writer therefore produces a report only while this form's Tag is a QueryDesigner
        ' object. MyItemName goes through ByRef and is filled by the shared method.
        Return GetMailReportFile(Me, GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner), MyItemName)
    End Function

    ''' <summary>
    ''' Writes MyWindow's query (designer or results window) as a report definition into a new folder under the mail directory
    ''' and returns the full path of the .rdl file. MyItemName receives the query item's name, which
    ''' is also the file name. Returns "" in three cases: the form has no tag of MyTagType, the
    ''' query yields no MDX, or any step throws. In the last case the error is shown in a message
    ''' box first.
    ''' </summary>
    Friend Shared Function GetMailReportFile(ByVal MyWindow As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource, ByVal MyTagType As Type, ByRef MyItemName As String) As String
        ' Three grid styles drive all cell formatting below. cs is used for measure cells,
        ' csRowHeader for the corner and the column header cells, and csColumnHeader for the row
        ' header cells. Each one is either the grid's existing style of that name or one added
        ' with defaults.
        Dim cs As C1.Win.C1FlexGrid.CellStyle
        Dim csRowHeader As C1.Win.C1FlexGrid.CellStyle
        Dim csColumnHeader As C1.Win.C1FlexGrid.CellStyle

        ' Loop indexes shared by every For loop below: over fixed entries, over the levels of one
        ' entry, and over the collected field names.
        Dim i, j As Integer

        ' Filled by GetReportServiceMdx together with the query text. Each entry is later broken
        ' into level unique names, making one field per level: columns come from this list and
        ' rows from the next.
        Dim MyFixedColumns As New CPStrings
        Dim MyFixedRows As New CPStrings

        Dim MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

        Dim MyCaption As String

        Dim MyFontSize As String

        Dim xWriter As XmlTextWriter

        ' Titles and Names are built in step. Index k of a Names list is the field name made from
        ' the level whose unique name sits at index k of the matching Titles list. The matrix and
        ' chart grouping loops rely on this pairing when they look a level up again by its title.
        Dim MyFixedColumnsTitle As New CPStrings
        Dim MyFixedRowsTitle As New CPStrings

        Dim MyFixedColumnsNames As New CPStrings
        Dim MyFixedRowsNames As New CPStrings

        ' A new list is made for each fixed entry, so levels extracted from one entry never carry
        ' over into the next.
        Dim MyColumnLevels As CPStrings
        Dim MyRowLevels As CPStrings

        MyCaption = ""

        ' The report is first written to this in-memory buffer. It is copied to disk only once the
        ' XML is finished, so a failure while writing happens before any folder or file is
        ' created.
        Dim m As MemoryStream
        Dim MyReportFileStreamWriter As FileStream

        Dim MyReportDirectoryInfo As DirectoryInfo
        ' Width in points for a row grouping, as returned by GetColumnWidth. A value of 0 makes
        ' that grouping fall back to 3 cm.
        Dim MyColumnWidth As Integer

        Dim FixedQuery As String

        Try

            ' Only a MyTagType tag produces a report. A missing tag, or a tag of any other
            ' type, falls through to the empty return at the end.
            If MyWindow.Tag Is Nothing Then

            ElseIf MyWindow.Tag.GetType Is MyTagType Then
                ' One call yields both the MDX and the filled column and row lists. The lists are
                ' read only on the branch where the query text is not empty.
                FixedQuery = MyWindow.QueryTableResult.GetReportServiceMdx(MyFixedColumns, MyFixedRows)

                If FixedQuery = "" Then

                Else

                    'Formatting
                    If MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles("TableRowHeaderStyle") IsNot Nothing Then
                        ' An existing row-header style on the grid is used unchanged, so the
                        ' report follows whatever the grid shows.
                        csRowHeader = MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles("TableRowHeaderStyle")
                    Else
                        ' Adding a style changes the grid itself: the new style stays in the
                        ' grid's collection after this method, so the next call finds it and skips
                        ' these defaults. Header defaults use system control colours and a regular
                        ' copy of the grid font, and this one centres its text.
                        csRowHeader = MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("TableRowHeaderStyle")
                        csRowHeader.Font = New System.Drawing.Font(MyWindow.CubePlayerResultsTableSource.GridQueryControl.Font, System.Drawing.FontStyle.Regular)
                        csRowHeader.BackColor = System.Drawing.SystemColors.ControlLight
                        csRowHeader.ForeColor = System.Drawing.SystemColors.ControlText
                        csRowHeader.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                        csRowHeader.Border.Color = System.Drawing.SystemColors.Control
                    End If

                    ' Same lookup-or-add for the style that the report applies to row header cells
                    ' and to measure captions on rows. Its default alignment is left instead of
                    ' centre.
                    If MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles("TableColumnHeaderStyle") IsNot Nothing Then
                        csColumnHeader = MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles("TableColumnHeaderStyle")
                    Else
                        csColumnHeader = MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("TableColumnHeaderStyle")
                        csColumnHeader.Font = New System.Drawing.Font(MyWindow.CubePlayerResultsTableSource.GridQueryControl.Font, System.Drawing.FontStyle.Regular)
                        csColumnHeader.BackColor = System.Drawing.SystemColors.ControlLight
                        csColumnHeader.ForeColor = System.Drawing.SystemColors.ControlText
                        csColumnHeader.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                        csColumnHeader.Border.Color = System.Drawing.SystemColors.Control
                    End If

                    ' Measure cells use the DataStyle style. When it has to be created, its
                    ' defaults are right-aligned text on a white background with system control
                    ' colours for text and border.
                    If MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles("DataStyle") IsNot Nothing Then
                        cs = MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles("DataStyle")
                    Else
                        cs = MyWindow.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("DataStyle")
                        cs.Font = New System.Drawing.Font(MyWindow.CubePlayerResultsTableSource.GridQueryControl.Font, System.Drawing.FontStyle.Regular)
                        cs.BackColor = System.Drawing.Color.White
                        cs.ForeColor = System.Drawing.SystemColors.ControlText
                        cs.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        cs.Border.Color = System.Drawing.SystemColors.Control
                    End If


                    ' The grid font size is used for the corner cell and the filler row header.
                    ' Every other text box takes its size from its own style's font.
                    MyFontSize = GetFontSize(MyWindow.CubePlayerResultsTableSource.GridQueryControl.Font)

                    ' With a Nothing encoding XmlTextWriter writes UTF-8, which agrees with the
                    ' declaration written by hand two lines below. Indented formatting affects
                    ' only layout, not content.
                    m = New MemoryStream
                    xWriter = New XmlTextWriter(m, Nothing)
                    With xWriter
                        .Formatting = Formatting.Indented
                        .WriteProcessingInstruction("xml", "version=""1.0"" encoding=""utf-8""")
                        .WriteStartElement("Report")

                        ' Both namespace URIs are read from the main form. The rd prefix declared
                        ' here is the one used later for rd:TypeName on measure fields.
                        .WriteAttributeString("xmlns", FormMain.MainForm.Reportxmlns)
                        .WriteAttributeString("xmlns:rd", FormMain.MainForm.Reportxmlns_rd)

                        ' An A4 portrait page with 1 cm margins on every side. The usable width is
                        ' 21 − 1 − 1 = 19 cm, which is the width given to the matrix and the chart
                        ' below. Language is an expression, so it is evaluated for each user when
                        ' the report runs.
                        .WriteElementString("PageWidth", "21cm")
                        .WriteElementString("PageHeight", "29.7cm")
                        .WriteElementString("InteractiveHeight", "27.7cm")
                        .WriteElementString("TopMargin", "1cm")
                        .WriteElementString("BottomMargin", "1cm")
                        .WriteElementString("LeftMargin", "1cm")
                        .WriteElementString("RightMargin", "1cm")
                        .WriteElementString("Language", "=User.Language")
                        .WriteElementString("Width", "21cm")


                        'DataSources
                        .WriteStartElement("DataSources")
                        ' One data source named DS1 uses the OLE DB provider, the selected cube's
                        ' database connection string and integrated security. The data set's
                        ' DataSourceName must repeat this name exactly.
                        .WriteStartElement("DataSource")
                        .WriteAttributeString("Name", "DS1")
                        .WriteStartElement("ConnectionProperties")
                        .WriteElementString("DataProvider", "OLEDB")
                        ' The connection string is taken from the database of the cube the query
                        ' runs on, so the mailed report queries that same database.
                        .WriteElementString("ConnectString", MyWindow.QueryTableResult.SelectedCube.Database.ConnectionString)
                        .WriteElementString("IntegratedSecurity", "true")
                        .WriteEndElement()
                        .WriteEndElement()
                        .WriteEndElement()

                        'DataSets
                        .WriteStartElement("DataSets")
                        ' The single data set, Set1, runs the MDX from GetReportServiceMdx. The
                        ' matrix and the chart both bind to it by this name.
                        .WriteStartElement("DataSet")
                        .WriteAttributeString("Name", "Set1")

                        .WriteStartElement("Query")
                        ' The MDX is written as element text, so the writer escapes characters
                        ' such as < and & that the query may contain.
                        .WriteElementString("CommandText", FixedQuery)
                        .WriteElementString("DataSourceName", "DS1")
                        .WriteEndElement

                        .WriteStartElement("Fields")

                        ' One field is made per level found in each fixed column entry. A level
                        ' the cube cannot resolve gets no field and never reaches the titles list,
                        ' so the column groupings later see only resolvable levels.
                        If MyFixedColumns.Count > 0 Then
                            For i = 0 To MyFixedColumns.Count - 1
                                MyColumnLevels = New CPStrings
                                MyWindow.QueryTableResult.ExtractColumnLevels(MyFixedColumns.Item(i), MyColumnLevels, False, True)
                                If MyColumnLevels.Count > 0 Then
                                    For j = 0 To MyColumnLevels.Count - 1
                                        Dim MyColumnLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                                        MyColumnLevel = MyWindow.QueryTableResult.SelectedCube.LevelFromUniqueName(MyColumnLevels.Item(j))

                                        If MyColumnLevel Is Nothing Then

                                        Else
                                            .WriteStartElement("Field")
                                            MyCaption = ""
                                            ' Field names include the hierarchy only when it
                                            ' differs from its dimension. Dimension Time,
                                            ' hierarchy Fiscal and level Month give GetValidName
                                            ' of Time_Fiscal_Month. When the hierarchy's unique
                                            ' name equals the dimension's, the result is
                                            ' GetValidName of Time_Month. This same string is
                                            ' later placed inside =Fields!name.Value expressions.
                                            If MyColumnLevel.Heirarchy.UniqueName <> MyColumnLevel.Dimension.UniqueName Then
                                                MyCaption = GetValidName(MyColumnLevel.Dimension.Name & "_" & MyColumnLevel.Heirarchy.Name & "_" & MyColumnLevel.Caption)
                                            Else
                                                MyCaption = GetValidName(MyColumnLevel.Dimension.Name & "_" & MyColumnLevel.Caption)
                                            End If
                                            .WriteAttributeString("Name", MyCaption)

                                            ' The data field reads the level's MEMBER_CAPTION
                                            ' property, so the report groups and labels rows and
                                            ' columns by member caption.
                                            .WriteElementString("DataField", MyColumnLevel.UniqueName & ".[MEMBER_CAPTION]")
                                            .WriteEndElement()
                                            ' Both lists are appended together, which keeps each
                                            ' name at the same index as the level unique name it
                                            ' came from.
                                            MyFixedColumnsNames.Add(MyCaption)
                                            MyFixedColumnsTitle.Add(MyColumnLevels.Item(j))
                                        End If

                                    Next
                                End If
                            Next
                        End If

                        ' Row entries follow exactly the same pattern as the columns above,
                        ' filling the row name and title lists instead.
                        If MyFixedRows.Count > 0 Then
                            For i = 0 To MyFixedRows.Count - 1
                                MyRowLevels = New CPStrings
                                MyWindow.QueryTableResult.ExtractRowLevels(MyFixedRows.Item(i), MyRowLevels, False, True)
                                If MyRowLevels.Count > 0 Then
                                    For j = 0 To MyRowLevels.Count - 1
                                        Dim MyRowLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                                        MyRowLevel = MyWindow.QueryTableResult.SelectedCube.LevelFromUniqueName(MyRowLevels.Item(j))

                                        If MyRowLevel Is Nothing Then

                                        Else
                                            .WriteStartElement("Field")
                                            MyCaption = ""
                                            If MyRowLevel.Heirarchy.UniqueName <> MyRowLevel.Dimension.UniqueName Then
                                                MyCaption = GetValidName(MyRowLevel.Dimension.Name & "_" & MyRowLevel.Heirarchy.Name & "_" & MyRowLevel.Caption)
                                            Else
                                                MyCaption = GetValidName(MyRowLevel.Dimension.Name & "_" & MyRowLevel.Caption)
                                            End If
                                            .WriteAttributeString("Name", MyCaption)

                                            .WriteElementString("DataField", MyRowLevel.UniqueName & ".[MEMBER_CAPTION]")
                                            .WriteEndElement()
                                            MyFixedRowsNames.Add(MyCaption)
                                            MyFixedRowsTitle.Add(MyRowLevels.Item(j))
                                        End If

                                    Next
                                End If
                            Next
                        End If

                        'Measure
                        If MyWindow.QueryTableResult.QueryMeasures.Count > 0 Then
                            ' Each measure becomes a field named from its caption and bound to its
                            ' measure name. The cell expressions, static captions and chart value
                            ' below rebuild that name with GetValidName on the caption. They reach
                            ' this field only through that shared rule.
                            For Each MyQueryMeasure In MyWindow.QueryTableResult.QueryMeasures
                                .WriteStartElement("Field")
                                .WriteAttributeString("Name", GetValidName(MyQueryMeasure.MeasureCaption))
                                .WriteElementString("rd:TypeName", "System.Object")
                                .WriteElementString("DataField", MyQueryMeasure.MeasureName)
                                .WriteEndElement()
                            Next
                        End If
                        .WriteEndElement() 'Fields
                        .WriteEndElement() 'DataSet
                        .WriteEndElement() 'DataSets

                        'Body
                        .WriteStartElement("Body")
                        ' The body height is a starting size. The matrix sits at the top left and
                        ' is 19 cm wide, which fills the space inside the margins.
                        .WriteElementString("Height", "6cm")
                        .WriteStartElement("ReportItems") 'Report Items

                        ' The matrix M1 binds to Set1. Its parts are written in this order: the
                        ' corner, the column widths, the data rows, the column groupings and the
                        ' row groupings.
                        .WriteStartElement("Matrix")
                        .WriteAttributeString("Name", "M1")

                        .WriteStartElement("Style")
                        .WriteStartElement("BorderColor")
                        .WriteElementString("Default", "LightGrey")
                        .WriteEndElement()

                        .WriteStartElement("BorderStyle")
                        .WriteElementString("Default", "Solid")
                        .WriteEndElement()

                        .WriteEndElement() 'Style

                        .WriteElementString("Left", "0cm")
                        .WriteElementString("Top", "0cm")
                        .WriteElementString("Width", "19cm")
                        .WriteElementString("Height", "3cm")
                        .WriteElementString("DataSetName", "Set1")
                        ' The top-left corner cell stays empty. It is styled like the surrounding
                        ' headers, with the row-header border colour and background.
                        .WriteStartElement("Corner")
                        .WriteStartElement("ReportItems")
                        .WriteStartElement("Textbox")
                        .WriteAttributeString("Name", "CornerCaption")
                        .WriteElementString("CanGrow", "true")
                        .WriteElementString("Value", "")
                        .WriteStartElement("Style")
                        .WriteElementString("FontFamily", MyWindow.CubePlayerResultsTableSource.GridQueryControl.Font.FontFamily.Name)
                        .WriteElementString("FontSize", MyFontSize)

                        .WriteStartElement("BorderColor")
                        .WriteElementString("Default", GetHTMLColor(csRowHeader.Border.Color))
                        .WriteEndElement()

                        .WriteStartElement("BorderStyle")
                        .WriteElementString("Default", "Solid")
                        .WriteEndElement()

                        .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(MyWindow))
                        .WriteEndElement()
                        .WriteEndElement()
                        .WriteEndElement()
                        .WriteEndElement()
                        ' The column count must match the static cells. With measures on columns
                        ' (axis position 0), one 3 cm column is written per measure; otherwise a
                        ' single column holds every measure cell. Three measures on columns give
                        ' three MatrixColumn elements, matching the three cells in the single row
                        ' and the three static column captions.
                        .WriteStartElement("MatrixColumns")
                        If MyWindow.QueryTableResult.MeasuresAxisPosition = 0 Then
                            For Each MyQueryMeasure In MyWindow.QueryTableResult.QueryMeasures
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

                        .WriteStartElement("MatrixRows") 'Matrix Rows
                        ' Axis position 0 writes one row holding a cell per measure. Position 1
                        ' writes one row per measure, each holding one cell. Any other value
                        ' writes no MatrixRow at all.
                        Select Case MyWindow.QueryTableResult.MeasuresAxisPosition
                            Case 0 'ColumnsAxis
                                .WriteStartElement("MatrixRow")
                                ' With row fields, the row height is the taller of the data font
                                ' and the row-header font (csColumnHeader). A 13-pixel data font
                                ' and a 16-pixel header font give the header font's height. Equal
                                ' heights use the data font, which yields the same value. Without
                                ' row fields only the data font counts.
                                If MyFixedRowsNames.Count > 0 Then
                                    If cs.Font.Height = csColumnHeader.Font.Height Then
                                        .WriteElementString("Height", GetFontHeight(cs.Font))
                                    Else
                                        If cs.Font.Height > csColumnHeader.Font.Height Then
                                            .WriteElementString("Height", GetFontHeight(cs.Font))
                                        Else
                                            .WriteElementString("Height", GetFontHeight(csColumnHeader.Font))
                                        End If
                                    End If
                                Else
                                    .WriteElementString("Height", GetFontHeight(cs.Font))
                                End If
                                .WriteStartElement("MatrixCells")
                                For Each MyQueryMeasure In MyWindow.QueryTableResult.QueryMeasures
                                    .WriteStartElement("MatrixCell")
                                    .WriteStartElement("ReportItems")
                                    .WriteStartElement("Textbox")
                                    ' Numeric measures are summed over each group a cell falls in.
                                    ' Other measures show the first value of the group instead.
                                    If MyQueryMeasure.IsNumeric = True Then
                                        .WriteElementString("Value", "=SUM(Fields!" & GetValidName(MyQueryMeasure.MeasureCaption) & ".Value)")
                                    Else
                                        .WriteElementString("Value", "=First(Fields!" & GetValidName(MyQueryMeasure.MeasureCaption) & ".Value)")
                                    End If
                                    .WriteStartElement("Style")
                                    ' The cell style copies the data style's font, size, border
                                    ' and background. The text colour is copied only when it is
                                    ' not empty.
                                    .WriteElementString("FontFamily", cs.Font.FontFamily.Name)
                                    .WriteElementString("FontSize", GetFontSize(cs.Font))
                                    .WriteStartElement("BorderColor")
                                    .WriteElementString("Default", GetHTMLColor(cs.Border.Color))
                                    .WriteEndElement()
                                    .WriteElementString("BackgroundColor", GetHTMLColor(cs.BackColor))
                                    If IsEmptyColor(cs.ForeColor) = False Then .WriteElementString("Color", GetHTMLColor(cs.ForeColor))

                                    .WriteStartElement("BorderStyle")
                                    .WriteElementString("Default", "Solid")
                                    .WriteEndElement()

                                    ' MeasureFormat writes further entries into the still-open
                                    ' Style element, so it must run before that element is closed
                                    ' on the next line.
                                    MeasureFormat(xWriter, MyQueryMeasure)
                                    .WriteEndElement()
                                    .WriteElementString("CanGrow", "false")
                                    .WriteEndElement()
                                    .WriteEndElement()
                                    .WriteEndElement()
                                Next
                                .WriteEndElement()
                                .WriteEndElement()
                            Case 1 'RowsAxis
                                ' Measures on rows: each measure gets its own MatrixRow, using the
                                ' same height rule as the single row above.
                                For Each MyQueryMeasure In MyWindow.QueryTableResult.QueryMeasures
                                    .WriteStartElement("MatrixRow")
                                    If MyFixedRowsNames.Count > 0 Then
                                        If cs.Font.Height = csColumnHeader.Font.Height Then
                                            .WriteElementString("Height", GetFontHeight(cs.Font))
                                        Else
                                            If cs.Font.Height > csColumnHeader.Font.Height Then
                                                .WriteElementString("Height", GetFontHeight(cs.Font))
                                            Else
                                                .WriteElementString("Height", GetFontHeight(csColumnHeader.Font))
                                            End If
                                        End If
                                    Else
                                        .WriteElementString("Height", GetFontHeight(cs.Font))
                                    End If

                                    .WriteStartElement("MatrixCells")
                                    .WriteStartElement("MatrixCell")
                                    .WriteStartElement("ReportItems")
                                    .WriteStartElement("Textbox")
                                    ' Only these per-measure cells get a name, caption_Cell.
                                    ' Report item names must not collide, and the captions, fields
                                    ' and groupings use different suffixes.
                                    .WriteAttributeString("Name", GetValidName(MyQueryMeasure.MeasureCaption) & "_Cell")
                                    If MyQueryMeasure.IsNumeric = True Then
                                        .WriteElementString("Value", "=SUM(Fields!" & GetValidName(MyQueryMeasure.MeasureCaption) & ".Value)")
                                    Else
                                        .WriteElementString("Value", "=First(Fields!" & GetValidName(MyQueryMeasure.MeasureCaption) & ".Value)")
                                    End If
                                    .WriteStartElement("Style")
                                    .WriteElementString("FontFamily", cs.Font.FontFamily.Name)
                                    .WriteElementString("FontSize", GetFontSize(cs.Font))
                                    .WriteStartElement("BorderColor")
                                    .WriteElementString("Default", GetHTMLColor(cs.Border.Color))
                                    .WriteEndElement()
                                    .WriteElementString("BackgroundColor", GetHTMLColor(cs.BackColor))
                                    If IsEmptyColor(cs.ForeColor) = False Then .WriteElementString("Color", GetHTMLColor(cs.ForeColor))

                                    .WriteStartElement("BorderStyle")
                                    .WriteElementString("Default", "Solid")
                                    .WriteEndElement()
                                    ' Here formatting is written inline rather than through
                                    ' MeasureFormat. Numeric measures get the n number format, and
                                    ' other measures are right-aligned.
                                    If MyQueryMeasure.IsNumeric = True Then
                                        .WriteElementString("Format", "n")
                                    Else
                                        .WriteElementString("TextAlign", "Right")
                                    End If
                                    .WriteEndElement()

                                    .WriteElementString("CanGrow", "false")
                                    ' These five closing calls end, in order, the Textbox,
                                    ' ReportItems, MatrixCell, MatrixCells and MatrixRow.
                                    .WriteEndElement()
                                    .WriteEndElement()
                                    .WriteEndElement()
                                    .WriteEndElement()
                                    .WriteEndElement()
                                Next
                        End Select
                        .WriteEndElement()

                        ' One dynamic column grouping is written per resolved column field, in the
                        ' order the fields were collected. Each groups on the field's value and
                        ' has a header cell styled with csRowHeader and sized by its font.
                        .WriteStartElement("ColumnGroupings") 'ColumnGroupings

                        If MyFixedColumnsNames.Count > 0 Then
                            For i = 0 To MyFixedColumnsNames.Count - 1
                                Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                                MyLevel = MyWindow.QueryTableResult.SelectedCube.LevelFromUniqueName(MyFixedColumnsTitle.Item(i))
                                If MyLevel Is Nothing Then

                                Else
                                    ' For a level of type All, the header shows fixed text instead
                                    ' of the field value. That text is the hierarchy's member
                                    ' caption if one is set, otherwise the level caption. The
                                    ' grouping expression is the same in both branches.
                                    If MyLevel.LevelType = Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum.All Then
                                        .WriteStartElement("ColumnGrouping")
                                        .WriteElementString("Height", GetFontHeight(csRowHeader.Font))
                                        .WriteStartElement("DynamicColumns")
                                        .WriteStartElement("ReportItems")
                                        .WriteStartElement("Textbox")
                                        ' Header text boxes are named field_Field and their
                                        ' groupings field_Group, which keeps them apart from the
                                        ' measure cells and the chart groupings.
                                        .WriteAttributeString("Name", MyFixedColumnsNames.Item(i) & "_Field")

                                        If MyLevel.Heirarchy.Member Is Nothing Then
                                            .WriteElementString("Value", MyLevel.Caption)
                                        Else
                                            .WriteElementString("Value", MyLevel.Heirarchy.Member.MemberCaption)
                                        End If
                                        .WriteElementString("CanGrow", "false")
                                        .WriteStartElement("Style")
                                        .WriteElementString("FontFamily", csRowHeader.Font.FontFamily.Name)
                                        .WriteElementString("FontSize", GetFontSize(csRowHeader.Font))
                                        .WriteElementString("TextAlign", "Center")

                                        .WriteStartElement("BorderColor")
                                        .WriteElementString("Default", GetHTMLColor(csRowHeader.Border.Color))
                                        .WriteEndElement()

                                        .WriteStartElement("BorderStyle")
                                        .WriteElementString("Default", "Solid")
                                        .WriteEndElement()

                                        .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(MyWindow))
                                        If IsEmptyColor(csRowHeader.ForeColor) = False Then .WriteElementString("Color", GetHTMLColor(csRowHeader.ForeColor))
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteStartElement("Grouping")
                                        .WriteAttributeString("Name", MyFixedColumnsNames.Item(i) & "_Group")
                                        .WriteStartElement("GroupExpressions")
                                        .WriteElementString("GroupExpression", "=Fields!" & MyFixedColumnsNames.Item(i) & ".Value")
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                    Else
                                        .WriteStartElement("ColumnGrouping")
                                        .WriteElementString("Height", GetFontHeight(csRowHeader.Font))
                                        .WriteStartElement("DynamicColumns")
                                        .WriteStartElement("ReportItems")
                                        .WriteStartElement("Textbox")
                                        .WriteAttributeString("Name", MyFixedColumnsNames.Item(i) & "_Field")
                                        ' For any other level, each header cell shows the value of
                                        ' the field it groups on.
                                        .WriteElementString("Value", "=Fields!" & MyFixedColumnsNames.Item(i) & ".Value")
                                        .WriteElementString("CanGrow", "false")
                                        .WriteStartElement("Style")
                                        .WriteElementString("FontFamily", csRowHeader.Font.FontFamily.Name)
                                        .WriteElementString("FontSize", GetFontSize(csRowHeader.Font))
                                        .WriteElementString("TextAlign", "Center")

                                        .WriteStartElement("BorderColor")
                                        .WriteElementString("Default", GetHTMLColor(csRowHeader.Border.Color))
                                        .WriteEndElement()

                                        .WriteStartElement("BorderStyle")
                                        .WriteElementString("Default", "Solid")
                                        .WriteEndElement()

                                        .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(MyWindow))
                                        If IsEmptyColor(csRowHeader.ForeColor) = False Then .WriteElementString("Color", GetHTMLColor(csRowHeader.ForeColor))
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteStartElement("Grouping")
                                        .WriteAttributeString("Name", MyFixedColumnsNames.Item(i) & "_Group")
                                        .WriteStartElement("GroupExpressions")
                                        .WriteElementString("GroupExpression", "=Fields!" & MyFixedColumnsNames.Item(i) & ".Value")
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                    End If
                                End If
                            Next

                        End If

                        ' With measures on columns, the measure captions form a static column
                        ' grouping written after the dynamic ones, so they are the innermost
                        ' column level, directly above the data cells.
                        If MyWindow.QueryTableResult.MeasuresAxisPosition = 0 Then
                            .WriteStartElement("ColumnGrouping")
                            .WriteElementString("Height", GetFontHeight(csRowHeader.Font))
                            .WriteStartElement("StaticColumns")
                            For Each MyQueryMeasure In MyWindow.QueryTableResult.QueryMeasures
                                .WriteStartElement("StaticColumn")
                                .WriteStartElement("ReportItems")
                                .WriteStartElement("Textbox")
                                ' The name goes through GetValidName with a _Caption suffix, while
                                ' the visible value is the raw caption.
                                .WriteAttributeString("Name", GetValidName(MyQueryMeasure.MeasureCaption) & "_Caption")
                                .WriteElementString("Value", MyQueryMeasure.MeasureCaption)

                                .WriteStartElement("Style")
                                .WriteElementString("FontFamily", csRowHeader.Font.FontFamily.Name)
                                .WriteElementString("FontSize", GetFontSize(csRowHeader.Font))
                                .WriteElementString("TextAlign", "Center")

                                .WriteStartElement("BorderColor")
                                .WriteElementString("Default", GetHTMLColor(csRowHeader.Border.Color))
                                .WriteEndElement()

                                .WriteStartElement("BorderStyle")
                                .WriteElementString("Default", "Solid")
                                .WriteEndElement()

                                .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(MyWindow))
                                If IsEmptyColor(csRowHeader.ForeColor) = False Then .WriteElementString("Color", GetHTMLColor(csRowHeader.ForeColor))
                                .WriteEndElement()
                                .WriteEndElement()
                                .WriteEndElement()
                                .WriteEndElement()
                            Next
                            .WriteEndElement()
                            .WriteEndElement()
                        End If

                        .WriteEndElement()

                        ' Row groupings mirror the column groupings. Their header cells take the
                        ' csColumnHeader style and the column-header background, and each grouping
                        ' carries a width.
                        .WriteStartElement("RowGroupings") 'RowGroupings
                        If MyFixedRowsNames.Count > 0 Then
                            For i = 0 To MyFixedRowsNames.Count - 1
                                Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                                MyLevel = MyWindow.QueryTableResult.SelectedCube.LevelFromUniqueName(MyFixedRowsTitle.Item(i))
                                If MyLevel Is Nothing Then

                                Else
                                    If MyLevel.LevelType = Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum.All Then
                                        .WriteStartElement("RowGrouping")
                                        ' The width comes from GetColumnWidth for the level. A
                                        ' result of 0 falls back to 3 cm, and any other value is
                                        ' written in points, so 80 becomes 80pt.
                                        MyColumnWidth = GetColumnWidth(MyWindow, MyLevel)
                                        If MyColumnWidth = 0 Then
                                            .WriteElementString("Width", "3cm")
                                        Else
                                            .WriteElementString("Width", MyColumnWidth.ToString & "pt")
                                        End If
                                        .WriteStartElement("DynamicRows")
                                        .WriteStartElement("ReportItems")
                                        .WriteStartElement("Textbox")
                                        .WriteAttributeString("Name", MyFixedRowsNames.Item(i) & "_Field")

                                        If MyLevel.Heirarchy.Member Is Nothing Then
                                            .WriteElementString("Value", MyLevel.Caption)
                                        Else
                                            .WriteElementString("Value", MyLevel.Heirarchy.Member.MemberCaption)
                                        End If
                                        .WriteStartElement("Style")
                                        .WriteElementString("FontFamily", csColumnHeader.Font.FontFamily.Name)
                                        .WriteElementString("FontSize", GetFontSize(csColumnHeader.Font))
                                        .WriteElementString("VerticalAlign", "Middle")

                                        .WriteStartElement("BorderColor")
                                        .WriteElementString("Default", GetHTMLColor(csColumnHeader.Border.Color))
                                        .WriteEndElement()

                                        .WriteStartElement("BorderStyle")
                                        .WriteElementString("Default", "Solid")
                                        .WriteEndElement()

                                        .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor(MyWindow))
                                        If IsEmptyColor(csColumnHeader.ForeColor) = False Then .WriteElementString("Color", GetHTMLColor(csColumnHeader.ForeColor))

                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteStartElement("Grouping")
                                        .WriteAttributeString("Name", MyFixedRowsNames.Item(i) & "_Group")
                                        .WriteStartElement("GroupExpressions")
                                        .WriteElementString("GroupExpression", "=Fields!" & MyFixedRowsNames.Item(i) & ".Value")
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                    Else
                                        .WriteStartElement("RowGrouping")
                                        MyColumnWidth = GetColumnWidth(MyWindow, MyLevel)
                                        If MyColumnWidth = 0 Then
                                            .WriteElementString("Width", "3cm")
                                        Else
                                            .WriteElementString("Width", MyColumnWidth.ToString & "pt")
                                        End If
                                        .WriteStartElement("DynamicRows")
                                        .WriteStartElement("ReportItems")
                                        .WriteStartElement("Textbox")
                                        .WriteAttributeString("Name", MyFixedRowsNames.Item(i) & "_Field")
                                        ' Non-All levels show each row member's field value,
                                        ' grouped on that same value.
                                        .WriteElementString("Value", "=Fields!" & MyFixedRowsNames.Item(i) & ".Value")
                                        .WriteStartElement("Style")
                                        .WriteElementString("FontFamily", csColumnHeader.Font.FontFamily.Name)
                                        .WriteElementString("FontSize", GetFontSize(csColumnHeader.Font))
                                        .WriteElementString("VerticalAlign", "Middle")

                                        .WriteStartElement("BorderColor")
                                        .WriteElementString("Default", GetHTMLColor(csColumnHeader.Border.Color))
                                        .WriteEndElement()

                                        .WriteStartElement("BorderStyle")
                                        .WriteElementString("Default", "Solid")
                                        .WriteEndElement()

                                        .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor(MyWindow))
                                        If IsEmptyColor(csColumnHeader.ForeColor) = False Then .WriteElementString("Color", GetHTMLColor(csColumnHeader.ForeColor))

                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteStartElement("Grouping")
                                        .WriteAttributeString("Name", MyFixedRowsNames.Item(i) & "_Group")
                                        .WriteStartElement("GroupExpressions")
                                        .WriteElementString("GroupExpression", "=Fields!" & MyFixedRowsNames.Item(i) & ".Value")
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                        .WriteEndElement()
                                    End If
                                End If
                            Next

                        End If

                        ' With measures on rows, their captions become a static row grouping 6 cm
                        ' wide. It is written after the dynamic row groupings, so it sits nearest
                        ' the data cells.
                        If MyWindow.QueryTableResult.MeasuresAxisPosition = 1 Then
                            .WriteStartElement("RowGrouping")
                            .WriteElementString("Width", "6cm")
                            .WriteStartElement("StaticRows")
                            For Each MyQueryMeasure In MyWindow.QueryTableResult.QueryMeasures
                                .WriteStartElement("StaticRow")
                                .WriteStartElement("ReportItems")
                                .WriteStartElement("Textbox")
                                .WriteAttributeString("Name", GetValidName(MyQueryMeasure.MeasureCaption) & "_Caption")
                                .WriteElementString("Value", MyQueryMeasure.MeasureCaption)

                                .WriteStartElement("Style")
                                .WriteElementString("FontFamily", csColumnHeader.Font.FontFamily.Name)
                                .WriteElementString("FontSize", GetFontSize(csColumnHeader.Font))
                                .WriteElementString("VerticalAlign", "Middle")

                                .WriteStartElement("BorderColor")
                                .WriteElementString("Default", GetHTMLColor(csColumnHeader.Border.Color))
                                .WriteEndElement()

                                .WriteStartElement("BorderStyle")
                                .WriteElementString("Default", "Solid")
                                .WriteEndElement()

                                .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor(MyWindow))
                                If IsEmptyColor(csColumnHeader.ForeColor) = False Then .WriteElementString("Color", GetHTMLColor(csColumnHeader.ForeColor))

                                .WriteEndElement()
                                .WriteEndElement()
                                .WriteEndElement()
                                .WriteEndElement()
                            Next
                            .WriteEndElement()
                            .WriteEndElement()
                        Else
                            ' When measures are not on rows and there are no row fields, no other
                            ' row grouping would be written. A 0 cm wide static row with an empty
                            ' text box named Group is added so RowGroupings still holds one
                            ' grouping.
                            If MyFixedRowsNames.Count = 0 Then
                                .WriteStartElement("RowGrouping")
                                .WriteElementString("Width", "0cm")
                                .WriteStartElement("StaticRows")
                                .WriteStartElement("StaticRow")
                                .WriteStartElement("ReportItems")
                                .WriteStartElement("Textbox")
                                .WriteAttributeString("Name", "Group")
                                .WriteElementString("Value", "")

                                .WriteStartElement("Style")
                                .WriteElementString("FontFamily", MyWindow.CubePlayerResultsTableSource.GridQueryControl.Font.FontFamily.Name)
                                .WriteElementString("FontSize", MyFontSize)
                                .WriteElementString("VerticalAlign", "Middle")

                                .WriteStartElement("BorderColor")
                                .WriteElementString("Default", "LightGrey")
                                .WriteEndElement()

                                .WriteStartElement("BorderStyle")
                                .WriteElementString("Default", "Solid")
                                .WriteEndElement()

                                .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(MyWindow))
                                .WriteEndElement()
                                .WriteEndElement()
                                .WriteEndElement()
                                .WriteEndElement()
                                .WriteEndElement()
                                .WriteEndElement()
                            End If
                        End If
                        ' Closes RowGroupings; the next call closes the Matrix.
                        .WriteEndElement()

                        .WriteEndElement()


                        ' The chart is written only when the window shows a graph panel. It shares
                        ' Set1 with the matrix, and its groupings reuse the same row and column
                        ' fields.
                        If MyWindow.IsGraphPanelPresent() = True Then
                            Dim MyChartType As String
                            Dim MyChartSubType As String
                            MyChartType = "Column"
                            MyChartSubType = "Plain"
                            'graph
                            .WriteStartElement("Chart")
                            .WriteAttributeString("Name", "C1")

                            ' Placed 4 cm from the top, which is 1 cm below the matrix's starting
                            ' 3 cm height, and 19 cm wide like the matrix.
                            .WriteElementString("Top", "4cm")
                            .WriteElementString("Height", "10cm")
                            .WriteElementString("Width", "19cm")

                            'Title
                            .WriteStartElement("Title")
                            ' The window's graph name has three uses: the chart title, the label
                            ' of the static series, and, through GetValidName, the field summed as
                            ' the chart value.
                            .WriteElementString("Caption", MyWindow.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.GraphName)

                            .WriteStartElement("Style")
                            .WriteElementString("FontFamily", MyWindow.CubePlayerResultsTableSource.GridQueryControl.Font.FontFamily.Name)
                            .WriteElementString("FontWeight", "Bold")
                            .WriteEndElement()
                            .WriteEndElement()

                            'Palette
                            .WriteElementString("Palette", "Default")

                            .WriteElementString("DataSetName", "Set1")

                            .WriteStartElement("Style")
                            .WriteElementString("BackgroundColor", "White")
                            .WriteEndElement()


                            'Legend
                            If MyWindow.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Visible = True Then
                                .WriteStartElement("Legend")
                                .WriteElementString("Visible", "true")
                                .WriteStartElement("Style")
                                .WriteStartElement("BorderStyle")
                                .WriteElementString("Default", "Solid")
                                .WriteEndElement()
                                .WriteEndElement()
                                .WriteElementString("Position", "RightCenter")
                                .WriteEndElement()
                            End If

                            'Tip
                            Select Case MyWindow.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartType
                                Case C1.Win.C1Chart.Chart2DTypeEnum.Area
                                    MyChartType = "Area"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.Bar
                                    MyChartType = "Column"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.Bubble
                                    MyChartType = "Bubble"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.Candle
                                    MyChartType = "Candle"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.Gantt
                                    MyChartType = "Gantt"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.HiLo
                                    MyChartType = "HiLo"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.HiLoOpenClose
                                    MyChartType = "HiLoOpenClose"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.Histogram
                                    MyChartType = "Histogram"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.Pie
                                    MyChartType = "Pie"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.Polar
                                    MyChartType = "Column"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.Radar
                                    MyChartType = "Column"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.Step
                                    MyChartType = "Step"
                                Case C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
                                    MyChartType = "Line"
                                Case Else
                                    MyChartType = "Column"
                            End Select

                            'Podtip
                            If MyWindow.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).Stacked Then
                                MyChartSubType = "Stacked"
                            Else
                                MyChartSubType = "Plain"
                            End If

                            If MyChartType = "Pie" Then
                                MyChartSubType = "Plain"
                            End If
                            .WriteElementString("Type", MyChartType)
                            .WriteElementString("Subtype", MyChartSubType)


                            'ThreeDProperties
                            .WriteStartElement("ThreeDProperties")
                            ' 3D settings are copied only when the window shows the chart in 3D:
                            ' the rotation unchanged, and the depth value as the inclination.
                            ' Shading and wall thickness are written in either case.
                            If MyWindow.CubePlayerResultsGraph2DSource.Show3D Then
                                .WriteElementString("Enabled", "true")
                                .WriteElementString("Rotation", MyWindow.CubePlayerResultsGraph2DSource.Show3DRotation.ToString)
                                .WriteElementString("Inclination", MyWindow.CubePlayerResultsGraph2DSource.Show3DDepth.ToString)
                            End If
                            .WriteElementString("Shading", "Simple")
                            .WriteElementString("WallThickness", "10")
                            .WriteEndElement()


                            'PlotArea
                            .WriteStartElement("PlotArea")
                            .WriteStartElement("Style")
                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()
                            .WriteElementString("BackgroundColor", "LightGrey")
                            .WriteEndElement() 'Style
                            .WriteEndElement() 'PlotArea


                            'CategoryAxis
                            .WriteStartElement("CategoryAxis")
                            .WriteStartElement("Axis")
                            .WriteElementString("Title", "Naslov od category axis")
                            .WriteStartElement("MajorGridLines")
                            If MyWindow.CubePlayerResultsGraph2DSource.GridLinesAxisX Then .WriteElementString("ShowGridLines", "true")
                            .WriteStartElement("Style")
                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()
                            .WriteEndElement()

                            .WriteEndElement()

                            .WriteStartElement("MinorGridLines")
                            If MyWindow.CubePlayerResultsGraph2DSource.GridLinesAxisX Then .WriteElementString("ShowGridLines", "true")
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

                            'ValueAxis
                            .WriteStartElement("ValueAxis")
                            .WriteStartElement("Axis")
                            .WriteElementString("Title", "Title od value axis")
                            .WriteStartElement("MajorGridLines")
                            If MyWindow.CubePlayerResultsGraph2DSource.GridLinesAxisY Then .WriteElementString("ShowGridLines", "true")
                            .WriteStartElement("Style")
                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()
                            .WriteEndElement()

                            .WriteEndElement()

                            .WriteStartElement("MinorGridLines")
                            If MyWindow.CubePlayerResultsGraph2DSource.GridLinesAxisY Then .WriteElementString("ShowGridLines", "true")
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

                            'SeriesGroupings
                            .WriteStartElement("SeriesGroupings")
                            If MyFixedRowsNames.Count > 0 Then
                                For i = 0 To MyFixedRowsNames.Count - 1
                                    Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                                    MyLevel = MyWindow.QueryTableResult.SelectedCube.LevelFromUniqueName(MyFixedRowsTitle.Item(i))
                                    If MyLevel Is Nothing Then

                                    Else
                                        .WriteStartElement("SeriesGrouping")
                                        .WriteStartElement("DynamicSeries")
                                        .WriteStartElement("Grouping")
                                        .WriteAttributeString("Name", MyFixedRowsNames.Item(i) & "ChartSeriesGroup")
                                        .WriteStartElement("GroupExpressions")
                                        .WriteElementString("GroupExpression", "=Fields!" & MyFixedRowsNames.Item(i) & ".Value")
                                        .WriteEndElement()
                                        .WriteEndElement()

                                        .WriteElementString("Label", "=Fields!" & MyFixedRowsNames.Item(i) & ".Value")
                                        .WriteEndElement()
                                        .WriteEndElement()
                                    End If
                                Next
                            End If

                            .WriteStartElement("SeriesGrouping")
                            .WriteStartElement("StaticSeries")
                            .WriteStartElement("StaticMember")
                            .WriteElementString("Label", MyWindow.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.GraphName)
                            .WriteEndElement()
                            .WriteEndElement()
                            .WriteEndElement()
                            .WriteEndElement()

                            'CategoryGroupings
                            .WriteStartElement("CategoryGroupings")
                            If MyFixedColumnsNames.Count > 0 Then
                                For i = 0 To MyFixedColumnsNames.Count - 1
                                    Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                                    MyLevel = MyWindow.QueryTableResult.SelectedCube.LevelFromUniqueName(MyFixedColumnsTitle.Item(i))
                                    If MyLevel Is Nothing Then

                                    Else
                                        .WriteStartElement("CategoryGrouping")
                                        .WriteStartElement("DynamicCategories")
                                        .WriteStartElement("Grouping")
                                        .WriteAttributeString("Name", MyFixedColumnsNames.Item(i) & "ChartSeriesGroup")
                                        .WriteStartElement("GroupExpressions")
                                        .WriteElementString("GroupExpression", "=Fields!" & MyFixedColumnsNames.Item(i) & ".Value")
                                        .WriteEndElement()
                                        .WriteEndElement()

                                        .WriteElementString("Label", "=Fields!" & MyFixedColumnsNames.Item(i) & ".Value")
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
                            ' The single data value sums the field named GetValidName of the graph
                            ' name. It resolves only if a measure field above was written under
                            ' that same name.
                            .WriteElementString("Value", "=Sum(Fields!" & GetValidName(MyWindow.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.GraphName) & ".Value)")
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

                        ' These three calls close ReportItems, Body and Report. Every element
                        ' opened above must already be closed for this nesting to come out right.
                        .WriteEndElement() 'Report Items
                        .WriteEndElement() 'Body
                        .WriteEndElement() 'Report

                        ' Flush pushes the text into the memory stream without closing the writer.
                        ' Closing the writer would also close the stream, and the copy to the file
                        ' below would then fail.
                        .Flush()
                    End With

                    Dim MyDirectory As String = ""
                    Dim MyReportFile As String = ""

                    ' Tag is read late-bound for its ItemName. The ByRef parameter is set before
                    ' the folder and file are made, so the caller sees the name even if a later
                    ' step throws and an empty string is returned.
                    MyItemName = MyWindow.Tag.ItemName

                    ' Each report gets a new folder named by a fresh GUID under the mail
                    ' directory, so reports with the same item name do not overwrite each other.
                    ' The item name is used verbatim as the file name. A name the file system
                    ' rejects makes the file operations throw, and the Catch shows the error.
                    MyDirectory = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
                    MyReportFile = MyDirectory & "\" & MyItemName & ".rdl"

                    MyReportDirectoryInfo = New DirectoryInfo(MyDirectory)
                    ' A folder that already exists under that name is deleted with all its
                    ' contents before it is created again, so the folder holds only this report.
                    If MyReportDirectoryInfo.Exists = True Then
                        MyReportDirectoryInfo.Delete(True)
                    End If
                    MyReportDirectoryInfo.Create()

                    ' FileMode.Create makes the file or truncates an existing one. WriteTo copies
                    ' the entire buffer regardless of its current position, and then both streams
                    ' are closed.
                    MyReportFileStreamWriter = New FileStream(MyReportFile, FileMode.Create)

                    m.WriteTo(MyReportFileStreamWriter)
                    MyReportFileStreamWriter.Close()
                    m.Close()

                    Return MyReportFile
                End If
            End If
        Catch ex As Exception
            ' Any failure in the steps above is shown with the exception's source as the caption,
            ' and then control jumps to the shared exit.
            MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            GoTo 1
        End Try
1:
        ' Reached from the Catch and from every path that finds no matching tag or no query. The
        ' successful Return above skips this line, so the cursor is reset only when an empty
        ' string is returned.
        FormMain.MainForm.Cursor = Cursors.Default
        Return ""

    End Function

End Class
End Namespace
