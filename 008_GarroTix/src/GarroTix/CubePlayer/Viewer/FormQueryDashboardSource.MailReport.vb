' Turns every live dashboard panel into one report definition, built as XML in a memory stream and
' then copied to a file under the mail directory. GetMailReportFile walks the panel groups three
' times with identical guards. The first pass writes one DataSource per panel, the second one
' DataSet with its MDX command and fields, and the third the body items: a matrix per panel and,
' for chart panels, a chart. The passes share the group counter, the six name lists and the
' per-panel name suffix, and each later pass refers by name to what an earlier pass wrote, so they
' must run in this order.
Imports System.IO
Imports System.Text
Imports System.Math
Imports System.IO.Path
Imports System.Resources
Imports System.Xml
Imports System.Drawing.Image
Imports System.ComponentModel
Imports System.Windows.Forms.Form
Imports Microsoft.Win32
Imports GarroTix.Common.Win32
Imports GarroTix.Strings
Imports GarroTix.DateAndTime
Imports GarroTix.Controls
Imports GarroTix.Controls.RichControls
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Forms
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports GarroTix.Controls.ControlBase
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports GarroTix.Utility
Imports C1.Win.C1Chart3D
Imports GarroTix.Utility.Documents
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Common.Tooltips

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormQueryDashboardSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
        Implements ISavableDocument


        ''' <summary>
        ''' Builds a report definition for every dashboard panel that has a live query result, saves
        ''' it as "&lt;item name&gt;.xml" in a new folder under the mail directory, and returns that
        ''' file's full path. It returns an empty string when any guard below fails or when an
        ''' exception is caught. MyItemName is set only on the path that reaches the save step.
        ''' </summary>
        Friend Function GetMailReportFile(ByRef MyItemName As String) As String

            ' Holds the MDX text that GetReportServiceMdx returns for one panel at a time. In the
            ' DataSet pass it becomes the CommandText. It is a plain String and is reset to empty
            ' before each call.
            Dim StringBuilderQuery As String = ""
            ' Filled once, before any panel is visited, with the text that is written unchanged
            ' into the corner and placeholder FontSize elements.
            Dim FONTSIZE As String = ""


            ' Reassigned for each panel in the body pass from that panel's own grid. GridLineStyle
            ' holds the grid's style named "DataStyle", so the data cells, their borders and the
            ' matrix row heights all follow it.
            Dim GridLineStyle As C1.Win.C1FlexGrid.CellStyle
            ' Holds the panel grid's "TableColumnHeaderStyle". In the matrix it styles the row
            ' groupings and the static measure rows, and it takes part in the row height choice.
            Dim TableColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle
            ' Holds the panel grid's "TableRowHeaderStyle". It styles the corner, the column
            ' groupings and the static measure columns.
            Dim TableRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle


            ' Loop variable for the panels inside one group, shared by all three passes.
            Dim MySmartPanel As GarroTix.Controls.SmartPanel.SmartPanel
            ' Loop variable over SmartPanelGroups. Each element is taken as a SmartPanelViewer
            ' that owns its own SmartPanels collection.
            Dim MySmartPanelGroup As GarroTix.Controls.SmartPanel.SmartPanelViewer


            ' A single variable serves every For Each over QueryMeasures below. Each loop
            ' overwrites it, so after a loop it holds the last measure visited and should not be
            ' read as meaning anything else.
            Dim QueryMeasure As QueryMeasure

            ' Holds the first child control of the current panel after the exact type check. It is
            ' reassigned in each pass, so at any point it refers to the panel being written.
            Dim CubePlayerDashboardDataSource As CubePlayerDashboardDataSource

            ' Filled by GetReportServiceMdx with the row-side and column-side names of the current
            ' panel. The lists are created once and cleared per panel, never recreated.
            Dim RowNames As CPStrings = New CPStrings()
            Dim ColumnNames As CPStrings = New CPStrings()

            ' Generated field names for the levels found on each side. These are the names used in
            ' every Fields! expression of the matrix and the chart.
            Dim RowDimensionsTableFields As CPStrings = New CPStrings()
            Dim ColumnDimensionsTableFields As CPStrings = New CPStrings()

            ' Holds the generated field name for a level, not the level's own unique name. The
            ' level's unique name goes into the UniqueNames lists below.
            Dim LevelUniqueName As String = ""

            ' Level unique names kept at the same index as the field names above. Later loops use
            ' this to look the Level up again from an index into the field list.
            Dim RowNamesUniqueNames As CPStrings = New CPStrings()
            Dim ColumnNamesUniqueNames As CPStrings = New CPStrings()

            ' The whole build runs in one Try. An error anywhere abandons the whole report rather
            ' than skipping one panel, whether it comes from one panel's data or from writing the
            ' file.
            Try
                ' When any of the nested conditions below fails, control falls out of the Try and
                ' on to Exit_Module. The caller then gets an empty string, and no message is
                ' shown.
                If Not MainPanelGroup Is Nothing Then
                    If Not MainPanelGroup.SmartPanelGroups Is Nothing Then
                        ' A panel group collection that exists but is empty also gives an empty
                        ' result, before any stream or writer is created.
                        If MainPanelGroup.SmartPanelGroups.Count > 0 Then
                            ' No report is built unless print preview is enabled. The method then
                            ' falls through and returns an empty string.
                            If IsPrintPreviewEnabled Then
                                ' A form without a Tag produces no file, because the Tag supplies
                                ' the item name for the output file.
                                If Not Me.Tag Is Nothing Then
                                    ' The Tag type is compared exactly, so a subclass of
                                    ' QueryDashBoard produces no file. The same Tag is cast to
                                    ' QueryDashBoard later to get the file name, and that cast
                                    ' relies on this check.
                                    If Me.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard) Then

                                        ' This font size comes from the form's own results grid,
                                        ' not from any panel's grid. It is used only for the empty
                                        ' corner textbox and for the placeholder row textbox.
                                        ' Every other textbox takes its size from the panel's own
                                        ' grid styles.
                                        FONTSIZE = GetFontSize(CubePlayerResultsTableSource.GridQueryControl.Font)

                                        ' The whole document is built in memory first. Nothing is
                                        ' created on disk until the writer has finished and been
                                        ' flushed, so an error during the passes leaves no file
                                        ' behind.
                                        Dim xmlString As System.IO.MemoryStream = New System.IO.MemoryStream
                                        ' The writer targets the memory stream, and later the
                                        ' stream's bytes are copied to the file unchanged, so the
                                        ' file holds exactly what the writer produced.
                                        Dim xmlWriter As XmlTextWriter = New XmlTextWriter(xmlString, Nothing)
                                        ' Every dotted call inside this With block goes to
                                        ' xmlWriter. The block stays open through all three
                                        ' passes, up to the Flush at the end.
                                        With xmlWriter

                                            ' Indentation only adds whitespace between elements.
                                            ' It does not change the report content.
                                            .Formatting = Formatting.Indented
                                            ' The writer is created without an encoding, so the
                                            ' declaration is written by hand. It names utf-8,
                                            ' which is what the writer produces when no encoding
                                            ' is given.
                                            .WriteProcessingInstruction("xml", "version=""1.0"" encoding=""utf-8""")
                                            ' The Report root stays open until the very end. The
                                            ' closing calls after the last pass close ReportItems,
                                            ' then Body, then this element.
                                            .WriteStartElement("Report")
                                            ' Both namespace values are read from the main form,
                                            ' so every report built here uses the same schema
                                            ' namespaces. The "rd" prefix declared next is the one
                                            ' the measure fields' rd:TypeName elements use.
                                            .WriteAttributeString("xmlns", FormMain.MainForm.Reportxmlns)
                                            .WriteAttributeString("xmlns:rd", FormMain.MainForm.Reportxmlns_rd)
                                            ' The page is A4 in portrait, 21cm wide and 29.7cm
                                            ' high.
                                            .WriteElementString("PageWidth", "21cm")
                                            .WriteElementString("PageHeight", "29.7cm")
                                            ' The interactive height is the page height less the
                                            ' top and bottom margins: 29.7cm minus 1cm minus 1cm
                                            ' gives 27.7cm.
                                            .WriteElementString("InteractiveHeight", "27.7cm")
                                            .WriteElementString("TopMargin", "1cm")
                                            .WriteElementString("BottomMargin", "1cm")
                                            .WriteElementString("LeftMargin", "1cm")
                                            ' With 1cm left and right margins, a 21cm page leaves
                                            ' 19cm of usable width, which is the width every
                                            ' matrix and chart below is given.
                                            .WriteElementString("RightMargin", "1cm")
                                            ' This is an expression, not a fixed language, so
                                            ' number and date formatting follow whoever views the
                                            ' report.
                                            .WriteElementString("Language", "=User.Language")
                                            ' The report width is written as the full page width
                                            ' of 21cm, while the items placed in the body are 19cm
                                            ' wide.
                                            .WriteElementString("Width", "21cm")

                                            ' Opened once. Every panel that passes the guards adds
                                            ' one DataSource inside it, and it is closed after the
                                            ' first pass.
                                            .WriteStartElement("DataSources")

                                            'datasource pocetok
                                            Dim RedefinedCounter As Integer = 0

                                            ' The counter is reset before each of the three passes
                                            ' and goes up once per panel group, not per panel. It
                                            ' also goes up for groups that have no panels. For
                                            ' example, the first panel of the third group gets
                                            ' "DSG3" in this pass, "SetG3" in the DataSet pass and
                                            ' "MG3" for its matrix, so the names line up across
                                            ' passes.
                                            RedefinedCounter = 0
                                            ' This loop, the DataSet loop and the ReportItems loop
                                            ' must skip exactly the same panels and count groups
                                            ' the same way. A DataSet refers to its DataSource by
                                            ' name, and a Matrix or Chart refers to its DataSet by
                                            ' name. If one pass skipped a panel that another pass
                                            ' kept, those references would point at names that
                                            ' were never written.
                                            For Each MySmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups

                                                RedefinedCounter += 1

                                                ' The inner loop runs only when the group has
                                                ' panels. By then the counter has already been
                                                ' raised for this group.
                                                If MySmartPanelGroup.SmartPanels.Count > 0 Then

                                                    For Each MySmartPanel In MySmartPanelGroup.SmartPanels

                                                        ' A panel without child controls is skipped before
                                                        ' Controls(0) is read. Reading index 0 of an empty
                                                        ' collection would throw, and the Catch would then
                                                        ' end the whole report.
                                                        If MySmartPanel.Controls.Count > 0 Then
                                                            ' Only the first child control of a panel is
                                                            ' examined. The type must match exactly, so a
                                                            ' control that derives from
                                                            ' CubePlayerDashboardDataSource is skipped in all
                                                            ' three passes.
                                                            If MySmartPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                                                                ' The cast cannot fail after the exact type test
                                                                ' above.
                                                                CubePlayerDashboardDataSource = CType(MySmartPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)

                                                                ' A panel counts as live only when its table source,
                                                                ' its query result, the result's CellSet and its
                                                                ' dashboard panel all exist. A panel whose query has
                                                                ' not run has no CellSet and is left out of all
                                                                ' three passes.
                                                                If Not CubePlayerDashboardDataSource.CubePlayerResultsTableSource Is Nothing Then
                                                                    If Not CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                                                                        If Not CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then
                                                                            If Not CubePlayerDashboardDataSource.QueryDashBoardPanel Is Nothing Then

                                                                                'data source
                                                                                .WriteStartElement("DataSource")
                                                                                ' Panels in the same group share the counter value.
                                                                                ' Names of sibling panels therefore differ only
                                                                                ' through GetValidName of their item names.
                                                                                .WriteAttributeString("Name", "DSG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                ' ConnectionProperties is closed by the first of the
                                                                                ' two end calls below, and the DataSource itself by
                                                                                ' the second.
                                                                                .WriteStartElement("ConnectionProperties")
                                                                                ' Every panel's provider is written as OLEDB, so
                                                                                ' each connection string must be one that OLE DB
                                                                                ' accepts.
                                                                                .WriteElementString("DataProvider", "OLEDB")
                                                                                ' Each panel's data source takes its connection
                                                                                ' string from the database of that panel's selected
                                                                                ' cube. Panels on different servers or databases
                                                                                ' therefore each keep their own connection.
                                                                                .WriteElementString("ConnectString", CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Database.ConnectionString)
                                                                                ' With integrated security the report connects as
                                                                                ' the Windows user who runs it, not with credentials
                                                                                ' stored in the file.
                                                                                .WriteElementString("IntegratedSecurity", "true")
                                                                                .WriteEndElement()

                                                                                .WriteEndElement()
                                                                                'data source kraj

                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Next MySmartPanel

                                                End If
                                            Next MySmartPanelGroup
                                            ' Closes DataSources. Every DataSource name that the
                                            ' DataSet pass refers to must already be inside this
                                            ' element.
                                            .WriteEndElement()


                                            'Datasource kraj
                                            'Dataset pocetok

                                            .WriteStartElement("DataSets")

                                            ' Without this reset the numbers would carry on from
                                            ' the first pass. With three groups this pass would
                                            ' start at 4 and write "SetG4" names pointing at
                                            ' "DSG4" sources that were never written.
                                            RedefinedCounter = 0
                                            For Each MySmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups

                                                ' Raised once per group, before the panels are
                                                ' checked, exactly as in the first pass.
                                                RedefinedCounter += 1

                                                If MySmartPanelGroup.SmartPanels.Count > 0 Then

                                                    For Each MySmartPanel In MySmartPanelGroup.SmartPanels

                                                        If MySmartPanel.Controls.Count > 0 Then
                                                            ' This is the same exact type test as in the
                                                            ' DataSource pass. A looser test here alone would
                                                            ' add DataSets whose DataSource does not exist.
                                                            If MySmartPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                                                                CubePlayerDashboardDataSource = CType(MySmartPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)

                                                                If Not CubePlayerDashboardDataSource.CubePlayerResultsTableSource Is Nothing Then
                                                                    If Not CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                                                                        If Not CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then
                                                                            ' The same four guards as in the DataSource pass, in
                                                                            ' the same order, so this pass keeps exactly the
                                                                            ' panels that got a DataSource.
                                                                            If Not CubePlayerDashboardDataSource.QueryDashBoardPanel Is Nothing Then

                                                                                '**************************************************************************
                                                                                'dataset
                                                                                RowNames.Clear()
                                                                                ColumnNames.Clear()
                                                                                ' The field lists and unique-name lists are emptied
                                                                                ' too, so the previous panel's fields cannot leak
                                                                                ' into this panel's Fields element.
                                                                                RowDimensionsTableFields.Clear()
                                                                                ColumnDimensionsTableFields.Clear()
                                                                                RowNamesUniqueNames.Clear()
                                                                                ColumnNamesUniqueNames.Clear()

                                                                                StringBuilderQuery = ""
                                                                                ' RowNames and ColumnNames are cleared just before
                                                                                ' this call. Whatever they hold afterwards belongs
                                                                                ' only to the current panel. The returned text
                                                                                ' becomes the DataSet's command text.
                                                                                StringBuilderQuery = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.GetReportServiceMdx(RowNames, ColumnNames)

                                                                                ' One DataSet is written per live panel, and it is
                                                                                ' closed after its Fields element.
                                                                                .WriteStartElement("DataSet")
                                                                                ' Built from the same counter and item name as the
                                                                                ' DataSource. For example, counter 2 and item
                                                                                ' "Sales" give "SetG2" followed by
                                                                                ' GetValidName("Sales").
                                                                                .WriteAttributeString("Name", "SetG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                ' The Query element holds only the command text and
                                                                                ' the name of the data source it runs against.
                                                                                .WriteStartElement("Query")

                                                                                ' The MDX is written as element text, so the writer
                                                                                ' escapes characters such as '<' and '&' for XML.
                                                                                .WriteElementString("CommandText", StringBuilderQuery)
                                                                                ' This must match, character for character, the Name
                                                                                ' written for this panel in the DataSource pass. It
                                                                                ' does, because the counter and item name are the
                                                                                ' same.
                                                                                .WriteElementString("DataSourceName", "DSG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                .WriteEndElement() 'close "Query"

                                                                                ' Fields lists the level fields from the row names
                                                                                ' first, then those from the column names, and last
                                                                                ' one field per measure.
                                                                                .WriteStartElement("Fields")

                                                                                ' When GetReportServiceMdx returns no row names, no
                                                                                ' level fields come from that side.
                                                                                ' RowDimensionsTableFields then stays empty, and the
                                                                                ' matrix gets no dynamic column groupings.
                                                                                If RowNames.Count > 0 Then

                                                                                    ' Each row name is expanded into its levels
                                                                                    ' separately.
                                                                                    For RowDimension As Integer = 0 To RowNames.Count - 1

                                                                                        ' A fresh list is made for each row name, so the
                                                                                        ' levels of one name are not mixed into the next.
                                                                                        Dim CornerLevels As CPStrings = New CPStrings

                                                                                        ' The names are crossed on purpose: each RowNames
                                                                                        ' entry goes through ExtractColumnLevels, and each
                                                                                        ' ColumnNames entry goes through ExtractRowLevels.
                                                                                        ' The matrix pass does the same, and it writes
                                                                                        ' RowDimensionsTableFields as ColumnGroupings and
                                                                                        ' ColumnDimensionsTableFields as RowGroupings.
                                                                                        ' Changing the mapping in one place without the
                                                                                        ' others would put fields on the wrong axis of the
                                                                                        ' matrix and the chart.
                                                                                        CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.ExtractColumnLevels(RowNames(RowDimension), CornerLevels, False, True)

                                                                                        ' A name that yields no levels adds no fields.
                                                                                        If CornerLevels.Count > 0 Then
                                                                                            For CornerLevel As Integer = 0 To CornerLevels.Count - 1

                                                                                                ' Reset to Nothing for each level, so a failed
                                                                                                ' lookup cannot reuse the previous level.
                                                                                                Dim SmartPanelLevel As Level = Nothing

                                                                                                ' LevelFromUniqueName is called on the panel's
                                                                                                ' selected cube. When it returns Nothing, the level
                                                                                                ' gets no field and is added to neither list.
                                                                                                SmartPanelLevel = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(CornerLevels(CornerLevel))

                                                                                                If Not SmartPanelLevel Is Nothing Then
                                                                                                    ' One Field element is written per level found.
                                                                                                    .WriteStartElement("Field")
                                                                                                    LevelUniqueName = ""
                                                                                                    ' The field name includes the hierarchy name only
                                                                                                    ' when the hierarchy is not the dimension itself.
                                                                                                    ' For example, dimension "Time", hierarchy "Fiscal"
                                                                                                    ' and level caption "Month" give
                                                                                                    ' GetValidName("Time_Fiscal_Month"). A level of a
                                                                                                    ' dimension whose only hierarchy shares its unique
                                                                                                    ' name gives GetValidName("Time_Month").
                                                                                                    If SmartPanelLevel.Heirarchy.UniqueName <> SmartPanelLevel.Dimension.UniqueName Then
                                                                                                        LevelUniqueName = GetValidName(SmartPanelLevel.Dimension.Name & "_" & SmartPanelLevel.Heirarchy.Name & "_" & SmartPanelLevel.Caption)
                                                                                                    Else
                                                                                                        LevelUniqueName = GetValidName(SmartPanelLevel.Dimension.Name & "_" & SmartPanelLevel.Caption)
                                                                                                    End If
                                                                                                    ' Matrix and chart expressions refer to this name as
                                                                                                    ' Fields!<name>.Value. The matrix pass rebuilds the
                                                                                                    ' name with the same rule instead of reading it from
                                                                                                    ' here, so the two derivations must stay identical.
                                                                                                    .WriteAttributeString("Name", LevelUniqueName)
                                                                                                    ' The field takes the member caption of the level,
                                                                                                    ' so groups and labels in the report show captions,
                                                                                                    ' not unique names.
                                                                                                    .WriteElementString("DataField", SmartPanelLevel.UniqueName & ".[MEMBER_CAPTION]")
                                                                                                    ' Closes this level's Field element.
                                                                                                    .WriteEndElement()

                                                                                                    ' These two lists are added to together, and only
                                                                                                    ' when the level was found. The same index therefore
                                                                                                    ' gives a field name and the level unique name it
                                                                                                    ' came from, and later loops rely on that when they
                                                                                                    ' read both lists with one index.
                                                                                                    RowDimensionsTableFields.Add(LevelUniqueName)
                                                                                                    RowNamesUniqueNames.Add(CornerLevels(CornerLevel))

                                                                                                End If
                                                                                            Next CornerLevel
                                                                                        End If

                                                                                    Next RowDimension

                                                                                End If

                                                                                ' Column names are handled like row names, but each
                                                                                ' goes through ExtractRowLevels and fills the
                                                                                ' column-side lists.
                                                                                If ColumnNames.Count > 0 Then

                                                                                    For ColumnDimension As Integer = 0 To ColumnNames.Count - 1

                                                                                        ' A fresh list is made for each column name, as on
                                                                                        ' the row side.
                                                                                        Dim ColumnLevels As CPStrings = New CPStrings

                                                                                        ' Extracts the levels of one column name into
                                                                                        ' ColumnLevels, with the two trailing arguments
                                                                                        ' passed as on the row side.
                                                                                        CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.ExtractRowLevels(ColumnNames(ColumnDimension), ColumnLevels, False, True)

                                                                                        If ColumnLevels.Count > 0 Then
                                                                                            For ColumnLevel As Integer = 0 To ColumnLevels.Count - 1

                                                                                                ' Reset for each level, as on the row side.
                                                                                                Dim SmartPanelLevel As Level = Nothing

                                                                                                ' The level is looked up on the same selected cube.
                                                                                                ' A missing level is skipped here and in the body
                                                                                                ' pass alike.
                                                                                                SmartPanelLevel = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(ColumnLevels(ColumnLevel))

                                                                                                ' Only a level that is found produces a Field and an
                                                                                                ' entry in the column-side lists.
                                                                                                If Not SmartPanelLevel Is Nothing Then
                                                                                                    .WriteStartElement("Field")
                                                                                                    LevelUniqueName = ""
                                                                                                    ' The naming rule is the same as on the row side, so
                                                                                                    ' a given level gets the same field name whichever
                                                                                                    ' side it comes from.
                                                                                                    If SmartPanelLevel.Heirarchy.UniqueName <> SmartPanelLevel.Dimension.UniqueName Then
                                                                                                        LevelUniqueName = GetValidName(SmartPanelLevel.Dimension.Name & "_" & SmartPanelLevel.Heirarchy.Name & "_" & SmartPanelLevel.Caption)
                                                                                                    Else
                                                                                                        LevelUniqueName = GetValidName(SmartPanelLevel.Dimension.Name & "_" & SmartPanelLevel.Caption)
                                                                                                    End If
                                                                                                    ' This name is the one that the matrix row groupings
                                                                                                    ' and the chart series groupings later use in
                                                                                                    ' Fields! expressions.
                                                                                                    .WriteAttributeString("Name", LevelUniqueName)
                                                                                                    ' Reads the member caption, as for row levels.
                                                                                                    .WriteElementString("DataField", SmartPanelLevel.UniqueName & ".[MEMBER_CAPTION]")
                                                                                                    .WriteEndElement()

                                                                                                    ColumnDimensionsTableFields.Add(LevelUniqueName)
                                                                                                    ' Added together with ColumnDimensionsTableFields
                                                                                                    ' under the same condition, so both lists keep the
                                                                                                    ' same length and order.
                                                                                                    ColumnNamesUniqueNames.Add(ColumnLevels(ColumnLevel))

                                                                                                End If
                                                                                            Next ColumnLevel
                                                                                        End If

                                                                                    Next ColumnDimension

                                                                                End If

                                                                                ' A query without measures writes only level fields
                                                                                ' into this DataSet.
                                                                                If CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Count > 0 Then


                                                                                    ' One Field is written per measure, in QueryMeasures
                                                                                    ' order. The matrix columns, cells and captions
                                                                                    ' below follow the same order.
                                                                                    For Each QueryMeasure In CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures

                                                                                        .WriteStartElement("Field")

                                                                                        ' A measure's field is named from its caption but
                                                                                        ' reads the column named by the measure name. Matrix
                                                                                        ' cells refer to it through GetValidName of the same
                                                                                        ' caption, so two measures whose captions give the
                                                                                        ' same valid name would produce two fields with one
                                                                                        ' name.
                                                                                        .WriteAttributeString("Name", GetValidName(QueryMeasure.MeasureCaption))
                                                                                        ' System.Object is declared because the measure may
                                                                                        ' or may not be numeric. The cell expression decides
                                                                                        ' later between SUM and First.
                                                                                        .WriteElementString("rd:TypeName", "System.Object")
                                                                                        ' The data field is the measure name, so the query
                                                                                        ' result must have a column with exactly that name.
                                                                                        .WriteElementString("DataField", QueryMeasure.MeasureName)

                                                                                        .WriteEndElement()

                                                                                    Next

                                                                                End If

                                                                                .WriteEndElement() 'close "Fields"

                                                                                ' Closes the DataSet opened for this panel.
                                                                                .WriteEndElement()
                                                                                '**************************************************************************
                                                                                'dataset kraj

                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                    Next MySmartPanel

                                                End If

                                            Next MySmartPanelGroup

                                            'dataset kraj


                                            'Body pocetok
                                            '
                                            .WriteEndElement() 'close "Datasets"

                                            ' The body height is fixed at 6cm, however many
                                            ' matrices and charts are placed in it.
                                            .WriteStartElement("Body")
                                            .WriteElementString("Height", "6cm")

                                            ' ReportItems collects every matrix and chart of all
                                            ' panels. It is closed only after the last group.
                                            .WriteStartElement("ReportItems")

                                            ' Declared outside the group loop, so the offset keeps
                                            ' growing across groups and is never reset between
                                            ' panels.
                                            Dim TempValue As Integer = 0

                                            ' Reset so that the body items get the same numbers as
                                            ' the DataSets they point to.
                                            RedefinedCounter = 0
                                            For Each MySmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups

                                                ' Raised per group before the panel checks, as in
                                                ' the other two passes.
                                                RedefinedCounter += 1

                                                If MySmartPanelGroup.SmartPanels.Count > 0 Then

                                                    For Each MySmartPanel In MySmartPanelGroup.SmartPanels

                                                        If MySmartPanel.Controls.Count > 0 Then
                                                            ' This is the same exact type test as in the other
                                                            ' passes, so only panels that have a DataSet get a
                                                            ' matrix.
                                                            If MySmartPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                                                                CubePlayerDashboardDataSource = CType(MySmartPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)

                                                                If Not CubePlayerDashboardDataSource.CubePlayerResultsTableSource Is Nothing Then
                                                                    If Not CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                                                                        If Not CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then
                                                                            ' The same four guards once more. A matrix is
                                                                            ' written only for a panel that also got a
                                                                            ' DataSource and a DataSet.
                                                                            If Not CubePlayerDashboardDataSource.QueryDashBoardPanel Is Nothing Then

                                                                                ' When the panel's grid has no style with this name,
                                                                                ' the style is added to the grid's own style
                                                                                ' collection and left there. A later call finds it
                                                                                ' and reuses it, including any changes made to it
                                                                                ' since.
                                                                                If CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Styles("TableRowHeaderStyle") Is Nothing Then
                                                                                    ' Styles.Add puts the new style into the panel
                                                                                    ' grid's own collection, which is why the lookup
                                                                                    ' above finds it on later calls.
                                                                                    TableRowHeaderStyle = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("TableRowHeaderStyle")
                                                                                    ' New Font with FontStyle.Regular copies the grid's
                                                                                    ' font at regular weight, so a bold grid font does
                                                                                    ' not make the headers bold.
                                                                                    TableRowHeaderStyle.Font = New Font(CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                                                                                    TableRowHeaderStyle.BackColor = SystemColors.ControlLight
                                                                                    TableRowHeaderStyle.ForeColor = SystemColors.ControlText
                                                                                    TableRowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                                                                                    TableRowHeaderStyle.Border.Color = SystemColors.Control
                                                                                Else
                                                                                    ' An existing style is used as it is, with whatever
                                                                                    ' font and colours it has now.
                                                                                    TableRowHeaderStyle = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Styles("TableRowHeaderStyle")
                                                                                End If

                                                                                If CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Styles("TableColumnHeaderStyle") Is Nothing Then

                                                                                    ' Created like the row header style, except that it
                                                                                    ' is left-aligned.
                                                                                    TableColumnHeaderStyle = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("TableColumnHeaderStyle")
                                                                                    TableColumnHeaderStyle.Font = New Font(CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                                                                                    TableColumnHeaderStyle.BackColor = SystemColors.ControlLight
                                                                                    TableColumnHeaderStyle.ForeColor = SystemColors.ControlText
                                                                                    TableColumnHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                                                                                    TableColumnHeaderStyle.Border.Color = SystemColors.Control

                                                                                Else

                                                                                    TableColumnHeaderStyle = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Styles("TableColumnHeaderStyle")

                                                                                End If

                                                                                ' Data cells, matrix row heights and the measure
                                                                                ' font sizes all take their values from this style,
                                                                                ' so it must exist before any matrix content is
                                                                                ' written.
                                                                                If CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Styles("DataStyle") Is Nothing Then
                                                                                    ' A newly created data style has a white background
                                                                                    ' and right-aligned text.
                                                                                    GridLineStyle = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("DataStyle")
                                                                                    GridLineStyle.Font = New Font(CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                                                                                    GridLineStyle.BackColor = System.Drawing.Color.White
                                                                                    GridLineStyle.ForeColor = SystemColors.ControlText
                                                                                    GridLineStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                                                                                    GridLineStyle.Border.Color = SystemColors.Control
                                                                                Else
                                                                                    GridLineStyle = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Styles("DataStyle")
                                                                                End If

                                                                                ' The lists are shared by all panels, so they are
                                                                                ' cleared before each panel. Otherwise one panel's
                                                                                ' levels would carry over into the next panel's
                                                                                ' groupings.
                                                                                RowNames.Clear()
                                                                                ColumnNames.Clear()

                                                                                RowDimensionsTableFields.Clear()
                                                                                ColumnDimensionsTableFields.Clear()

                                                                                RowNamesUniqueNames.Clear()
                                                                                ColumnNamesUniqueNames.Clear()

                                                                                StringBuilderQuery = ""
                                                                                ' Called again only to refill the row and column
                                                                                ' name lists, which were cleared above. The lists
                                                                                ' must come out the same as in the DataSet pass, so
                                                                                ' that every Fields! name used below exists in this
                                                                                ' panel's DataSet.
                                                                                StringBuilderQuery = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.GetReportServiceMdx(RowNames, ColumnNames)


                                                                                ' This pass only rebuilds the lists. No Field
                                                                                ' elements are written here.
                                                                                If RowNames.Count > 0 Then

                                                                                    For RowDimension As Integer = 0 To RowNames.Count - 1

                                                                                        Dim CornerLevels As CPStrings = New CPStrings

                                                                                        ' The same crossed call as in the DataSet pass, with
                                                                                        ' the same arguments, so the same levels come out in
                                                                                        ' the same order.
                                                                                        CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.ExtractColumnLevels(RowNames(RowDimension), CornerLevels, False, True)

                                                                                        If CornerLevels.Count > 0 Then
                                                                                            For CornerLevel As Integer = 0 To CornerLevels.Count - 1

                                                                                                Dim SmartPanelLevel As Level = Nothing

                                                                                                SmartPanelLevel = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(CornerLevels(CornerLevel))

                                                                                                ' The same level lookup and naming as in the DataSet
                                                                                                ' pass. A level skipped here but kept there, or the
                                                                                                ' other way round, would leave a field and its
                                                                                                ' grouping out of step.
                                                                                                If Not SmartPanelLevel Is Nothing Then
                                                                                                    LevelUniqueName = ""
                                                                                                    If SmartPanelLevel.Heirarchy.UniqueName <> SmartPanelLevel.Dimension.UniqueName Then
                                                                                                        LevelUniqueName = GetValidName(SmartPanelLevel.Dimension.Name & "_" & SmartPanelLevel.Heirarchy.Name & "_" & SmartPanelLevel.Caption)
                                                                                                    Else
                                                                                                        LevelUniqueName = GetValidName(SmartPanelLevel.Dimension.Name & "_" & SmartPanelLevel.Caption)
                                                                                                    End If

                                                                                                    ' Entries are added in the same order as in the
                                                                                                    ' DataSet pass. Index i of this list therefore names
                                                                                                    ' the same field that the DataSet wrote at that
                                                                                                    ' position.
                                                                                                    RowDimensionsTableFields.Add(LevelUniqueName)
                                                                                                    RowNamesUniqueNames.Add(CornerLevels(CornerLevel))

                                                                                                End If
                                                                                            Next CornerLevel
                                                                                        End If

                                                                                    Next RowDimension

                                                                                End If

                                                                                If ColumnNames.Count > 0 Then

                                                                                    For ColumnDimension As Integer = 0 To ColumnNames.Count - 1

                                                                                        Dim ColumnLevels As CPStrings = New CPStrings

                                                                                        ' Column names go through ExtractRowLevels here too,
                                                                                        ' matching the DataSet pass.
                                                                                        CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.ExtractRowLevels(ColumnNames(ColumnDimension), ColumnLevels, False, True)

                                                                                        If ColumnLevels.Count > 0 Then
                                                                                            For ColumnLevel As Integer = 0 To ColumnLevels.Count - 1

                                                                                                Dim SmartPanelLevel As Level = Nothing

                                                                                                SmartPanelLevel = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(ColumnLevels(ColumnLevel))

                                                                                                If Not SmartPanelLevel Is Nothing Then

                                                                                                    LevelUniqueName = ""
                                                                                                    If SmartPanelLevel.Heirarchy.UniqueName <> SmartPanelLevel.Dimension.UniqueName Then
                                                                                                        LevelUniqueName = GetValidName(SmartPanelLevel.Dimension.Name & "_" & SmartPanelLevel.Heirarchy.Name & "_" & SmartPanelLevel.Caption)
                                                                                                    Else
                                                                                                        LevelUniqueName = GetValidName(SmartPanelLevel.Dimension.Name & "_" & SmartPanelLevel.Caption)
                                                                                                    End If

                                                                                                    ' Filled in step with ColumnNamesUniqueNames, as in
                                                                                                    ' the DataSet pass.
                                                                                                    ColumnDimensionsTableFields.Add(LevelUniqueName)
                                                                                                    ColumnNamesUniqueNames.Add(ColumnLevels(ColumnLevel))

                                                                                                End If
                                                                                            Next ColumnLevel
                                                                                        End If

                                                                                    Next ColumnDimension

                                                                                End If

                                                                                'matrix / tabela pocetok

                                                                                .WriteStartElement("Matrix")

                                                                                ' Matrix, DataSet and DataSource names share the
                                                                                ' suffix of counter plus valid item name, so each
                                                                                ' matrix reaches its own panel's data.
                                                                                .WriteAttributeString("Name", "MG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                ' The matrix gets a solid light grey outer border,
                                                                                ' while the cells take their own borders from the
                                                                                ' grid styles.
                                                                                .WriteStartElement("Style")

                                                                                .WriteStartElement("BorderColor")
                                                                                .WriteElementString("Default", "LightGrey")
                                                                                .WriteEndElement()  'kraj od bordercolor

                                                                                .WriteStartElement("BorderStyle")
                                                                                .WriteElementString("Default", "Solid")
                                                                                .WriteEndElement()  'kraj od borderstyle

                                                                                .WriteEndElement() 'kraj od style

                                                                                ' Every matrix starts at the left edge of the body.
                                                                                .WriteElementString("Left", "0cm")
                                                                                ' PageBreakAtStart puts each matrix on a new page.
                                                                                .WriteElementString("PageBreakAtStart", "true")

                                                                                ' TempValue is the running top offset in
                                                                                ' centimetres, and it grows by 10 after each matrix
                                                                                ' and each chart. For example, panel one's matrix
                                                                                ' sits at 0cm and its chart at 10cm, and panel two's
                                                                                ' matrix sits at 20cm. Each item also starts on a
                                                                                ' new page.
                                                                                If TempValue = 0 Then
                                                                                    .WriteElementString("Top", "0cm")
                                                                                Else
                                                                                    .WriteElementString("Top", TempValue.ToString & "cm")
                                                                                End If

                                                                                'Top count
                                                                                TempValue += 10
                                                                                ' 19cm is the page width of 21cm less the two 1cm
                                                                                ' margins.
                                                                                .WriteElementString("Width", "19cm")
                                                                                ' 3cm is the height written for the matrix item
                                                                                ' itself.
                                                                                .WriteElementString("Height", "3cm")
                                                                                ' This must equal the "SetG" name written for this
                                                                                ' panel in the DataSet pass. It does as long as the
                                                                                ' counter and item name are the same.
                                                                                .WriteElementString("DataSetName", "SetG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                'pocetok corner

                                                                                .WriteStartElement("Corner")

                                                                                ' The corner holds a single textbox.
                                                                                .WriteStartElement("ReportItems")

                                                                                .WriteStartElement("Textbox")

                                                                                ' The "CornerCaptionG" prefix plus the counter and
                                                                                ' item suffix keeps the corner textboxes of
                                                                                ' different panels apart.
                                                                                .WriteAttributeString("Name", "CornerCaptionG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                .WriteElementString("CanGrow", "true")
                                                                                ' The corner cell is left empty and only styled, so
                                                                                ' its border and background match the header cells
                                                                                ' around it.
                                                                                .WriteElementString("Value", "")

                                                                                .WriteStartElement("Style")
                                                                                ' The font family comes from this panel's grid,
                                                                                ' while the size is FONTSIZE from the form's own
                                                                                ' grid, so the two can come from different grids.
                                                                                .WriteElementString("FontFamily", CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Font.FontFamily.Name)
                                                                                .WriteElementString("FontSize", FONTSIZE)

                                                                                .WriteStartElement("BorderColor")
                                                                                ' The corner border uses the row header border
                                                                                ' colour, the same as the column grouping headers
                                                                                ' next to it.
                                                                                .WriteElementString("Default", GetHTMLColor(TableRowHeaderStyle.Border.Color))
                                                                                .WriteEndElement()  'kraj od bordercolor

                                                                                .WriteStartElement("BorderStyle")
                                                                                .WriteElementString("Default", "Solid")
                                                                                .WriteEndElement()  'kraj od borderstyle
                                                                                ' The background comes from
                                                                                ' GetHTMLRowHeaderBackgroundColor on the panel's
                                                                                ' table source, the same call the column grouping
                                                                                ' headers use.
                                                                                .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(CubePlayerDashboardDataSource.CubePlayerResultsTableSource)) 'kraj od backgroundcolor


                                                                                .WriteEndElement() 'kraj od style

                                                                                .WriteEndElement() 'kraj od textbox
                                                                                .WriteEndElement() 'kraj od reportitems
                                                                                .WriteEndElement() 'kraj od corner


                                                                                ' kraj corner

                                                                                .WriteStartElement("MatrixColumns")
                                                                                ' The number of MatrixColumn entries must equal the
                                                                                ' number of cells in each MatrixRow below. With
                                                                                ' measures on columns there is one column per
                                                                                ' measure. Otherwise there is a single column. For
                                                                                ' example, three measures on columns give three
                                                                                ' MatrixColumn entries and one MatrixRow of three
                                                                                ' cells.
                                                                                If CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.MeasuresAxisPosition = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MeasuresAxisPositions.Columns Then

                                                                                    ' One MatrixColumn is written per measure, in
                                                                                    ' QueryMeasures order. The single MatrixRow in the
                                                                                    ' Columns case below writes one cell per measure in
                                                                                    ' the same order.
                                                                                    For Each QueryMeasure In CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures

                                                                                        .WriteStartElement("MatrixColumn")
                                                                                        ' Every data column is 3cm wide.
                                                                                        .WriteElementString("Width", "3cm")

                                                                                        .WriteEndElement()

                                                                                    Next
                                                                                Else

                                                                                    ' A single 3cm column is written when measures are
                                                                                    ' on rows or in any other axis position.
                                                                                    .WriteStartElement("MatrixColumn")
                                                                                    .WriteElementString("Width", "3cm")
                                                                                    .WriteEndElement()

                                                                                End If

                                                                                .WriteEndElement() 'kraj od matrixcolumns

                                                                                .WriteStartElement("MatrixRows")

                                                                                ' With measures on columns there is one row holding
                                                                                ' one cell per measure. With measures on rows there
                                                                                ' is one row per measure, each holding a single
                                                                                ' cell. For example, three measures on rows give
                                                                                ' three MatrixRow entries of one cell each, which
                                                                                ' matches the single MatrixColumn written above.
                                                                                Select Case CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.MeasuresAxisPosition

                                                                                    Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MeasuresAxisPositions.Columns

                                                                                        ' In this case a single row carries all measure
                                                                                        ' cells.
                                                                                        .WriteStartElement("MatrixRow")

                                                                                        If ColumnDimensionsTableFields.Count > 0 Then

                                                                                            ' When column-dimension fields exist, the row height
                                                                                            ' is the larger of the data font height and the
                                                                                            ' column header font height, so both kinds of text
                                                                                            ' fit. The equal case and the "data is larger" case
                                                                                            ' give the same result. Without column-dimension
                                                                                            ' fields only the data font counts.
                                                                                            If GridLineStyle.Font.Height = TableColumnHeaderStyle.Font.Height Then
                                                                                                .WriteElementString("Height", GetFontHeight(GridLineStyle.Font))
                                                                                            Else
                                                                                                If GridLineStyle.Font.Height > TableColumnHeaderStyle.Font.Height Then
                                                                                                    .WriteElementString("Height", GetFontHeight(GridLineStyle.Font))
                                                                                                Else
                                                                                                    .WriteElementString("Height", GetFontHeight(TableColumnHeaderStyle.Font))
                                                                                                End If
                                                                                            End If
                                                                                        Else
                                                                                            .WriteElementString("Height", GetFontHeight(GridLineStyle.Font))
                                                                                        End If

                                                                                        .WriteStartElement("MatrixCells")

                                                                                        ' Cells are written in QueryMeasures order, the same
                                                                                        ' order as the MatrixColumns and the static measure
                                                                                        ' captions.
                                                                                        For Each QueryMeasure In CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures

                                                                                            .WriteStartElement("MatrixCell") 'pocetok od matrixelement

                                                                                            .WriteStartElement("ReportItems") 'pocetok od reportitems

                                                                                            .WriteStartElement("Textbox") 'pocetok od textbox

                                                                                            ' Textbox names must be unique in the whole report.
                                                                                            ' The name joins the measure's valid caption,
                                                                                            ' "_CellG", the group counter and the panel's valid
                                                                                            ' item name.
                                                                                            .WriteAttributeString("Name", GetValidName(QueryMeasure.MeasureCaption) & "_CellG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                            ' Numeric measures are summed over the group. Other
                                                                                            ' measures show the first value in the group,
                                                                                            ' because such values cannot be added. The Fields!
                                                                                            ' name must be built exactly as the measure field
                                                                                            ' was named in the DataSet.
                                                                                            If QueryMeasure.IsNumeric Then
                                                                                                .WriteElementString("Value", "=SUM(Fields!" & GetValidName(QueryMeasure.MeasureCaption) & ".Value)")
                                                                                            Else
                                                                                                .WriteElementString("Value", "=First(Fields!" & GetValidName(QueryMeasure.MeasureCaption) & ".Value)")
                                                                                            End If

                                                                                            .WriteStartElement("Style")

                                                                                            ' Data cells use the font of the panel grid's
                                                                                            ' DataStyle, unlike the corner, which uses FONTSIZE.
                                                                                            .WriteElementString("FontFamily", GridLineStyle.Font.FontFamily.Name)
                                                                                            .WriteElementString("FontSize", GetFontSize(GridLineStyle.Font))

                                                                                            .WriteStartElement("BorderColor")
                                                                                            ' Cell borders take the data style's border colour.
                                                                                            .WriteElementString("Default", GetHTMLColor(GridLineStyle.Border.Color))
                                                                                            .WriteEndElement()  'kraj od bordercolor

                                                                                            ' The cell background is the data style's back
                                                                                            ' colour, which is white for a style created above.
                                                                                            .WriteElementString("BackgroundColor", GetHTMLColor(GridLineStyle.BackColor))


                                                                                            ' The Color element is written only when the fore
                                                                                            ' colour is not empty. Otherwise the report's
                                                                                            ' default text colour applies.
                                                                                            If Not IsEmptyColor(GridLineStyle.ForeColor) = True Then
                                                                                                .WriteElementString("Color", GetHTMLColor(GridLineStyle.ForeColor))
                                                                                            End If

                                                                                            .WriteStartElement("BorderStyle")
                                                                                            .WriteElementString("Default", "Solid")
                                                                                            .WriteEndElement()  'kraj od borderstyle

                                                                                            ' Numeric measures get the "n" number format.
                                                                                            ' Non-numeric ones get no format and are aligned
                                                                                            ' right by hand, to match the numbers.
                                                                                            If QueryMeasure.IsNumeric Then
                                                                                                ' "n" is the standard number format with group
                                                                                                ' separators. With =User.Language it follows the
                                                                                                ' viewer's culture, so 1234.5 shows as 1,234.50
                                                                                                ' under en-US.
                                                                                                .WriteElementString("Format", "n")
                                                                                            Else
                                                                                                .WriteElementString("TextAlign", "Right")
                                                                                            End If


                                                                                            .WriteEndElement() 'kraj od style


                                                                                            ' With CanGrow false, each data cell keeps the row
                                                                                            ' height chosen above, and longer text does not make
                                                                                            ' the row taller.
                                                                                            .WriteElementString("CanGrow", "false")

                                                                                            .WriteEndElement() 'kraj od textbox

                                                                                            .WriteEndElement() 'kraj od reportitems

                                                                                            .WriteEndElement() 'kraj od matrixelement

                                                                                        Next

                                                                                        .WriteEndElement() 'kraj od matrixcells
                                                                                        .WriteEndElement() 'kraj od matrixrow

                                                                                    ' An axis position other than Columns or Rows
                                                                                    ' matches neither Case, and MatrixRows is then
                                                                                    ' written with no rows.
                                                                                    Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MeasuresAxisPositions.Rows

                                                                                        ' One MatrixRow is written per measure, in
                                                                                        ' QueryMeasures order, matching the static row
                                                                                        ' captions written later.
                                                                                        For Each QueryMeasure In CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures
                                                                                            .WriteStartElement("MatrixRow")

                                                                                            ' The height rule is the same as in the Columns
                                                                                            ' case. The styles do not change between measures,
                                                                                            ' so every measure row gets the same height.
                                                                                            If ColumnDimensionsTableFields.Count > 0 Then

                                                                                                If GridLineStyle.Font.Height = TableColumnHeaderStyle.Font.Height Then
                                                                                                    .WriteElementString("Height", GetFontHeight(GridLineStyle.Font))
                                                                                                Else
                                                                                                    If GridLineStyle.Font.Height > TableColumnHeaderStyle.Font.Height Then
                                                                                                        .WriteElementString("Height", GetFontHeight(GridLineStyle.Font))
                                                                                                    Else
                                                                                                        .WriteElementString("Height", GetFontHeight(TableColumnHeaderStyle.Font))
                                                                                                    End If
                                                                                                End If
                                                                                            Else
                                                                                                .WriteElementString("Height", GetFontHeight(GridLineStyle.Font))
                                                                                            End If

                                                                                            ' Each measure row holds exactly one cell, matching
                                                                                            ' the single MatrixColumn.
                                                                                            .WriteStartElement("MatrixCells")

                                                                                            .WriteStartElement("MatrixCell") 'pocetok od matrixelement

                                                                                            .WriteStartElement("ReportItems") 'pocetok od reportitems

                                                                                            .WriteStartElement("Textbox") 'pocetok od textbox

                                                                                            ' The name is the same as in the Columns case, but
                                                                                            ' only one of the two cases runs for a panel, so the
                                                                                            ' names do not clash.
                                                                                            .WriteAttributeString("Name", GetValidName(QueryMeasure.MeasureCaption) & "_CellG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                            If QueryMeasure.IsNumeric Then
                                                                                                .WriteElementString("Value", "=SUM(Fields!" & GetValidName(QueryMeasure.MeasureCaption) & ".Value)")
                                                                                            Else
                                                                                                .WriteElementString("Value", "=First(Fields!" & GetValidName(QueryMeasure.MeasureCaption) & ".Value)")
                                                                                            End If

                                                                                            .WriteStartElement("Style")

                                                                                            .WriteElementString("FontFamily", GridLineStyle.Font.FontFamily.Name)
                                                                                            .WriteElementString("FontSize", GetFontSize(GridLineStyle.Font))

                                                                                            .WriteStartElement("BorderColor")
                                                                                            .WriteElementString("Default", GetHTMLColor(GridLineStyle.Border.Color))
                                                                                            .WriteEndElement()  'kraj od bordercolor

                                                                                            .WriteElementString("BackgroundColor", GetHTMLColor(GridLineStyle.BackColor))


                                                                                            If Not IsEmptyColor(GridLineStyle.ForeColor) = True Then
                                                                                                .WriteElementString("Color", GetHTMLColor(GridLineStyle.ForeColor))
                                                                                            End If

                                                                                            .WriteStartElement("BorderStyle")
                                                                                            .WriteElementString("Default", "Solid")
                                                                                            .WriteEndElement()  'kraj od borderstyle

                                                                                            If QueryMeasure.IsNumeric Then
                                                                                                .WriteElementString("Format", "n")
                                                                                            Else
                                                                                                .WriteElementString("TextAlign", "Right")
                                                                                            End If


                                                                                            .WriteEndElement() 'kraj od style


                                                                                            .WriteElementString("CanGrow", "false")

                                                                                            .WriteEndElement() 'kraj od textbox

                                                                                            .WriteEndElement() 'kraj od reportitems

                                                                                            .WriteEndElement() 'kraj od matrixelement

                                                                                            ' Closes MatrixCells and then the MatrixRow for this
                                                                                            ' one measure.
                                                                                            .WriteEndElement() 'kraj od matrixcells
                                                                                            .WriteEndElement() 'kraj od matrixrow

                                                                                        Next

                                                                                End Select

                                                                                .WriteEndElement() 'kraj od matrixrows


                                                                                ' ColumnGroupings holds the dynamic groupings from
                                                                                ' the row-name levels first, then the static measure
                                                                                ' captions when measures are on columns.
                                                                                .WriteStartElement("ColumnGroupings")

                                                                                ' Column groupings come from the row-name levels;
                                                                                ' see the crossed extraction above. There is one
                                                                                ' nested ColumnGrouping per level, in list order, so
                                                                                ' the first level is the outermost.
                                                                                If RowDimensionsTableFields.Count > 0 Then

                                                                                    ' The loop runs over field indexes, and the same
                                                                                    ' index reads the level unique name from
                                                                                    ' RowNamesUniqueNames.
                                                                                    For ColumnNameUniqueName As Integer = 0 To RowDimensionsTableFields.Count - 1

                                                                                        Dim nelkiClass4 As Level
                                                                                        nelkiClass4 = Nothing
                                                                                        ' The level is looked up again by unique name to
                                                                                        ' read its type and captions. The list holds only
                                                                                        ' levels that were found, but when a lookup returns
                                                                                        ' Nothing the grouping is skipped.
                                                                                        nelkiClass4 = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(RowNamesUniqueNames(ColumnNameUniqueName))

                                                                                        If Not nelkiClass4 Is Nothing Then

                                                                                            ' An "All" level has one member, so its header shows
                                                                                            ' a fixed caption instead of a field value. It is
                                                                                            ' still grouped by its field, so the header spans
                                                                                            ' that single group.
                                                                                            If nelkiClass4.LevelType = Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum.All Then

                                                                                                ' Both branches write the same structure and differ
                                                                                                ' only in the header Value.
                                                                                                .WriteStartElement("ColumnGrouping")
                                                                                                ' The header height comes from the row header font.
                                                                                                .WriteElementString("Height", GetFontHeight(TableRowHeaderStyle.Font))

                                                                                                .WriteStartElement("DynamicColumns")
                                                                                                .WriteStartElement("ReportItems")
                                                                                                .WriteStartElement("Textbox")
                                                                                                ' The header textbox name is "_FieldG" plus the
                                                                                                ' counter and item suffix. The grouping uses
                                                                                                ' "_GroupG" with the same parts, so the two never
                                                                                                ' share a name.
                                                                                                .WriteAttributeString("Name", RowDimensionsTableFields(ColumnNameUniqueName) & "_FieldG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                                ' The hierarchy's member caption, when set, takes
                                                                                                ' precedence over the level caption.
                                                                                                If Not nelkiClass4.Heirarchy.Member Is Nothing Then
                                                                                                    .WriteElementString("Value", nelkiClass4.Heirarchy.Member.MemberCaption)
                                                                                                Else
                                                                                                    .WriteElementString("Value", nelkiClass4.Caption)
                                                                                                End If

                                                                                                ' The header keeps its height and does not grow with
                                                                                                ' longer captions.
                                                                                                .WriteElementString("CanGrow", "false")

                                                                                                .WriteStartElement("Style")
                                                                                                .WriteElementString("FontFamily", TableRowHeaderStyle.Font.FontFamily.Name)
                                                                                                .WriteElementString("FontSize", GetFontSize(TableRowHeaderStyle.Font))
                                                                                                ' Column headers are always centred, whatever
                                                                                                ' TextAlign the grid style holds.
                                                                                                .WriteElementString("TextAlign", "Center")

                                                                                                .WriteStartElement("BorderColor")
                                                                                                .WriteElementString("Default", GetHTMLColor(TableRowHeaderStyle.Border.Color))
                                                                                                .WriteEndElement()  'kraj od bordercolor

                                                                                                .WriteStartElement("BorderStyle")
                                                                                                .WriteElementString("Default", "Solid")
                                                                                                .WriteEndElement()  'kraj od borderstyle

                                                                                                .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(CubePlayerDashboardDataSource.CubePlayerResultsTableSource))

                                                                                                ' As with data cells, a Color element is written
                                                                                                ' only when the header style's fore colour is not
                                                                                                ' empty.
                                                                                                If Not IsEmptyColor(TableRowHeaderStyle.ForeColor) = True Then
                                                                                                    .WriteElementString("Color", GetHTMLColor(TableRowHeaderStyle.ForeColor))
                                                                                                End If


                                                                                                .WriteEndElement() 'kraj od style

                                                                                                .WriteEndElement() 'kraj od textbox
                                                                                                .WriteEndElement() 'kraj od reportitems

                                                                                                .WriteStartElement("Grouping")
                                                                                                .WriteAttributeString("Name", RowDimensionsTableFields(ColumnNameUniqueName) & "_GroupG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))
                                                                                                .WriteStartElement("GroupExpressions")
                                                                                                ' The group expression is the same field the DataSet
                                                                                                ' defines for this level. A name change on one side
                                                                                                ' must be made on the other.
                                                                                                .WriteElementString("GroupExpression", "=Fields!" & RowDimensionsTableFields(ColumnNameUniqueName) & ".Value")
                                                                                                .WriteEndElement() 'kraj od groupexpressions
                                                                                                .WriteEndElement() 'kraj od grouping

                                                                                                .WriteEndElement() 'kraj od dynamiccolumns

                                                                                                .WriteEndElement()  'closes ColumnGrouping

                                                                                            Else

                                                                                                ' Same as the "All" branch, except for the header
                                                                                                ' value.
                                                                                                .WriteStartElement("ColumnGrouping")
                                                                                                .WriteElementString("Height", GetFontHeight(TableRowHeaderStyle.Font))

                                                                                                .WriteStartElement("DynamicColumns")
                                                                                                .WriteStartElement("ReportItems")
                                                                                                .WriteStartElement("Textbox")
                                                                                                .WriteAttributeString("Name", RowDimensionsTableFields(ColumnNameUniqueName) & "_FieldG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))
                                                                                                ' Non-"All" levels show each group's own member
                                                                                                ' caption through the field value.
                                                                                                .WriteElementString("Value", "=Fields!" & RowDimensionsTableFields(ColumnNameUniqueName) & ".Value")
                                                                                                .WriteElementString("CanGrow", "false")

                                                                                                .WriteStartElement("Style")
                                                                                                .WriteElementString("FontFamily", TableRowHeaderStyle.Font.FontFamily.Name)
                                                                                                .WriteElementString("FontSize", GetFontSize(TableRowHeaderStyle.Font))
                                                                                                .WriteElementString("TextAlign", "Center")

                                                                                                .WriteStartElement("BorderColor")
                                                                                                .WriteElementString("Default", GetHTMLColor(TableRowHeaderStyle.Border.Color))
                                                                                                .WriteEndElement()  'kraj od bordercolor

                                                                                                .WriteStartElement("BorderStyle")
                                                                                                .WriteElementString("Default", "Solid")
                                                                                                .WriteEndElement()  'kraj od borderstyle

                                                                                                .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(CubePlayerDashboardDataSource.CubePlayerResultsTableSource))

                                                                                                If Not IsEmptyColor(TableRowHeaderStyle.ForeColor) = True Then
                                                                                                    .WriteElementString("Color", GetHTMLColor(TableRowHeaderStyle.ForeColor))
                                                                                                End If


                                                                                                .WriteEndElement() 'kraj od style

                                                                                                .WriteEndElement() 'kraj od textbox
                                                                                                .WriteEndElement() 'kraj od reportitems

                                                                                                .WriteStartElement("Grouping")
                                                                                                .WriteAttributeString("Name", RowDimensionsTableFields(ColumnNameUniqueName) & "_GroupG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))
                                                                                                .WriteStartElement("GroupExpressions")
                                                                                                .WriteElementString("GroupExpression", "=Fields!" & RowDimensionsTableFields(ColumnNameUniqueName) & ".Value")
                                                                                                .WriteEndElement() 'kraj od groupexpressions
                                                                                                .WriteEndElement() 'kraj od grouping

                                                                                                .WriteEndElement() 'kraj od dynamiccolumns

                                                                                                .WriteEndElement()  'closes ColumnGrouping


                                                                                            End If

                                                                                        End If

                                                                                    Next ColumnNameUniqueName

                                                                                End If

                                                                                ' Measure captions are written as a static column
                                                                                ' grouping only when measures are on columns. It
                                                                                ' comes after all dynamic column groupings, so
                                                                                ' measures form the innermost column level.
                                                                                If CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.MeasuresAxisPosition = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MeasuresAxisPositions.Columns Then

                                                                                    ' A single static column grouping holds all measure
                                                                                    ' captions. Its height is the row header font
                                                                                    ' height, as for the dynamic groupings.
                                                                                    .WriteStartElement("ColumnGrouping")
                                                                                    .WriteElementString("Height", GetFontHeight(TableRowHeaderStyle.Font))

                                                                                    ' One StaticColumn is written per measure, in the
                                                                                    ' same order as the MatrixColumns and the data
                                                                                    ' cells.
                                                                                    .WriteStartElement("StaticColumns")
                                                                                    For Each QueryMeasure In CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures

                                                                                        .WriteStartElement("StaticColumn")
                                                                                        .WriteStartElement("ReportItems")
                                                                                        .WriteStartElement("Textbox")
                                                                                        ' "_CaptionG" keeps the caption textbox name apart
                                                                                        ' from the data cell named with "_CellG" for the
                                                                                        ' same measure.
                                                                                        .WriteAttributeString("Name", GetValidName(QueryMeasure.MeasureCaption) & "_CaptionG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))


                                                                                        ' The caption is written as literal text, not as an
                                                                                        ' expression, so its characters are not checked
                                                                                        ' against the valid-name rule the field names use.
                                                                                        .WriteElementString("Value", QueryMeasure.MeasureCaption)

                                                                                        .WriteStartElement("Style")
                                                                                        .WriteElementString("FontFamily", TableRowHeaderStyle.Font.FontFamily.Name)
                                                                                        .WriteElementString("FontSize", GetFontSize(TableRowHeaderStyle.Font))
                                                                                        ' Captions are centred, like the dynamic column
                                                                                        ' headers.
                                                                                        .WriteElementString("TextAlign", "Center")

                                                                                        .WriteStartElement("BorderColor")
                                                                                        .WriteElementString("Default", GetHTMLColor(TableRowHeaderStyle.Border.Color))
                                                                                        .WriteEndElement()  'kraj od bordercolor

                                                                                        .WriteStartElement("BorderStyle")
                                                                                        .WriteElementString("Default", "Solid")
                                                                                        .WriteEndElement()  'kraj od borderstyle

                                                                                        .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(CubePlayerDashboardDataSource.CubePlayerResultsTableSource))

                                                                                        If Not IsEmptyColor(TableRowHeaderStyle.ForeColor) = True Then
                                                                                            .WriteElementString("Color", GetHTMLColor(TableRowHeaderStyle.ForeColor))
                                                                                        End If


                                                                                        .WriteEndElement() 'kraj od style

                                                                                        .WriteEndElement() 'kraj od textbox
                                                                                        .WriteEndElement() 'kraj od reportitems
                                                                                        .WriteEndElement()  'closes staticcolumn
                                                                                    Next

                                                                                    .WriteEndElement() 'closes staticcolumns
                                                                                    .WriteEndElement()  'closes ColumnGrouping
                                                                                End If

                                                                                .WriteEndElement() 'kraj od columngroupings

                                                                                ' RowGroupings holds the dynamic groupings from the
                                                                                ' column-name levels. After them come either the
                                                                                ' static measure rows or, when needed, a
                                                                                ' placeholder.
                                                                                .WriteStartElement("RowGroupings")

                                                                                ' Row groupings come from the column-name levels.
                                                                                ' Each gets the column header style, mirroring the
                                                                                ' way column groupings use the row header style.
                                                                                If ColumnDimensionsTableFields.Count > 0 Then


                                                                                    ' The field index and the unique-name index are the
                                                                                    ' same, as on the column side.
                                                                                    For RowNameUniqueName As Integer = 0 To ColumnDimensionsTableFields.Count - 1

                                                                                        Dim nelkiClass4 As Level = Nothing
                                                                                        ' The same lookup again, reading
                                                                                        ' ColumnNamesUniqueNames at the field's index.
                                                                                        nelkiClass4 = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(ColumnNamesUniqueNames(RowNameUniqueName))

                                                                                        If Not nelkiClass4 Is Nothing Then

                                                                                            ' As on the column side, an "All" level gets a fixed
                                                                                            ' caption and any other level gets the field value.
                                                                                            If nelkiClass4.LevelType = Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum.All Then

                                                                                                .WriteStartElement("RowGrouping")

                                                                                                ' A measured width of 0 falls back to 3cm. Any other
                                                                                                ' value is taken as points. For example, 72 becomes
                                                                                                ' "72pt".
                                                                                                Dim MyColumnWidthString As Integer = GetColumnWidth(CubePlayerDashboardDataSource.CubePlayerResultsTableSource, nelkiClass4)

                                                                                                If MyColumnWidthString = 0 Then
                                                                                                    .WriteElementString("Width", "3cm")
                                                                                                Else
                                                                                                    .WriteElementString("Width", MyColumnWidthString.ToString & "pt")
                                                                                                End If


                                                                                                .WriteStartElement("DynamicRows")
                                                                                                .WriteStartElement("ReportItems")
                                                                                                .WriteStartElement("Textbox")
                                                                                                .WriteAttributeString("Name", ColumnDimensionsTableFields(RowNameUniqueName) & "_FieldG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                                ' The same choice as for "All" column groups: the
                                                                                                ' member caption when present, otherwise the level
                                                                                                ' caption.
                                                                                                If Not nelkiClass4.Heirarchy.Member Is Nothing Then
                                                                                                    .WriteElementString("Value", nelkiClass4.Heirarchy.Member.MemberCaption)
                                                                                                Else
                                                                                                    .WriteElementString("Value", nelkiClass4.Caption)
                                                                                                End If

                                                                                                .WriteStartElement("Style")
                                                                                                .WriteElementString("FontFamily", TableColumnHeaderStyle.Font.FontFamily.Name)
                                                                                                .WriteElementString("FontSize", GetFontSize(TableColumnHeaderStyle.Font))
                                                                                                ' Row headers are aligned vertically to the middle
                                                                                                ' rather than centred horizontally like the column
                                                                                                ' headers.
                                                                                                .WriteElementString("VerticalAlign", "Middle")
                                                                                                .WriteStartElement("BorderColor")
                                                                                                .WriteElementString("Default", GetHTMLColor(TableColumnHeaderStyle.Border.Color))
                                                                                                .WriteEndElement()  'kraj od bordercolor

                                                                                                .WriteStartElement("BorderStyle")
                                                                                                .WriteElementString("Default", "Solid")
                                                                                                .WriteEndElement()  'kraj od borderstyle

                                                                                                ' Row headers take their background from
                                                                                                ' GetHTMLColumnHeaderBackgroundColor and their font,
                                                                                                ' border and text colour from the column header
                                                                                                ' style, mirroring the column groupings.
                                                                                                .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor(CubePlayerDashboardDataSource.CubePlayerResultsTableSource))

                                                                                                If Not IsEmptyColor(TableColumnHeaderStyle.ForeColor) = True Then
                                                                                                    .WriteElementString("Color", GetHTMLColor(TableColumnHeaderStyle.ForeColor))
                                                                                                End If


                                                                                                .WriteEndElement() 'kraj od style

                                                                                                .WriteEndElement() 'kraj od textbox
                                                                                                .WriteEndElement() 'kraj od reportitems

                                                                                                .WriteStartElement("Grouping")
                                                                                                .WriteAttributeString("Name", ColumnDimensionsTableFields(RowNameUniqueName) & "_GroupG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))
                                                                                                .WriteStartElement("GroupExpressions")
                                                                                                .WriteElementString("GroupExpression", "=Fields!" & ColumnDimensionsTableFields(RowNameUniqueName) & ".Value")
                                                                                                .WriteEndElement() 'kraj od groupexpressions
                                                                                                .WriteEndElement() 'kraj od grouping

                                                                                                .WriteEndElement() 'kraj od dynamicrows

                                                                                                .WriteEndElement()  'closes RowGrouping

                                                                                            Else

                                                                                                ' Same as the "All" branch, except that the header
                                                                                                ' shows each group's field value.
                                                                                                .WriteStartElement("RowGrouping")

                                                                                                Dim MyColumnWidthString As Integer = GetColumnWidth(CubePlayerDashboardDataSource.CubePlayerResultsTableSource, nelkiClass4)

                                                                                                If MyColumnWidthString = 0 Then
                                                                                                    .WriteElementString("Width", "3cm")
                                                                                                Else
                                                                                                    .WriteElementString("Width", MyColumnWidthString.ToString & "pt")
                                                                                                End If

                                                                                                .WriteStartElement("DynamicRows")
                                                                                                .WriteStartElement("ReportItems")
                                                                                                .WriteStartElement("Textbox")
                                                                                                .WriteAttributeString("Name", ColumnDimensionsTableFields(RowNameUniqueName) & "_FieldG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))
                                                                                                ' Each row header shows its group's member caption
                                                                                                ' through the field value.
                                                                                                .WriteElementString("Value", "=Fields!" & ColumnDimensionsTableFields(RowNameUniqueName) & ".Value")


                                                                                                .WriteStartElement("Style")
                                                                                                .WriteElementString("FontFamily", TableColumnHeaderStyle.Font.FontFamily.Name)
                                                                                                .WriteElementString("FontSize", GetFontSize(TableColumnHeaderStyle.Font))
                                                                                                .WriteElementString("VerticalAlign", "Middle")
                                                                                                .WriteStartElement("BorderColor")
                                                                                                .WriteElementString("Default", GetHTMLColor(TableColumnHeaderStyle.Border.Color))
                                                                                                .WriteEndElement()  'kraj od bordercolor

                                                                                                .WriteStartElement("BorderStyle")
                                                                                                .WriteElementString("Default", "Solid")
                                                                                                .WriteEndElement()  'kraj od borderstyle

                                                                                                .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor(CubePlayerDashboardDataSource.CubePlayerResultsTableSource))

                                                                                                If Not IsEmptyColor(TableColumnHeaderStyle.ForeColor) = True Then
                                                                                                    .WriteElementString("Color", GetHTMLColor(TableColumnHeaderStyle.ForeColor))
                                                                                                End If


                                                                                                .WriteEndElement() 'kraj od style

                                                                                                .WriteEndElement() 'kraj od textbox
                                                                                                .WriteEndElement() 'kraj od reportitems


                                                                                                .WriteStartElement("Grouping")
                                                                                                .WriteAttributeString("Name", ColumnDimensionsTableFields(RowNameUniqueName) & "_GroupG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))
                                                                                                .WriteStartElement("GroupExpressions")
                                                                                                .WriteElementString("GroupExpression", "=Fields!" & ColumnDimensionsTableFields(RowNameUniqueName) & ".Value")
                                                                                                .WriteEndElement() 'kraj od groupexpressions
                                                                                                .WriteEndElement() 'kraj od grouping

                                                                                                .WriteEndElement() 'kraj od dynamicrows

                                                                                                .WriteEndElement()  'closes RowGrouping


                                                                                            End If

                                                                                        End If

                                                                                    Next RowNameUniqueName
                                                                                End If

                                                                                ' With measures on rows, their captions form a
                                                                                ' static row grouping 6cm wide. It comes after the
                                                                                ' dynamic row groupings, so measures are the
                                                                                ' innermost row level.
                                                                                If CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.MeasuresAxisPosition = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MeasuresAxisPositions.Rows Then

                                                                                    ' A single static row grouping holds all measure
                                                                                    ' captions.
                                                                                    .WriteStartElement("RowGrouping")
                                                                                    ' The captions column is a fixed 6cm wide and is not
                                                                                    ' measured with GetColumnWidth.
                                                                                    .WriteElementString("Width", "6cm")

                                                                                    .WriteStartElement("StaticRows")
                                                                                    ' One StaticRow is written per measure, in the same
                                                                                    ' order as the MatrixRows written above.
                                                                                    For Each QueryMeasure In CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures

                                                                                        .WriteStartElement("StaticRow")
                                                                                        .WriteStartElement("ReportItems")
                                                                                        .WriteStartElement("Textbox")
                                                                                        .WriteAttributeString("Name", GetValidName(QueryMeasure.MeasureCaption) & "_CaptionG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))


                                                                                        ' As with the column captions, the caption is
                                                                                        ' written as literal text.
                                                                                        .WriteElementString("Value", QueryMeasure.MeasureCaption)

                                                                                        .WriteStartElement("Style")
                                                                                        .WriteElementString("FontFamily", TableColumnHeaderStyle.Font.FontFamily.Name)
                                                                                        .WriteElementString("FontSize", GetFontSize(TableColumnHeaderStyle.Font))
                                                                                        .WriteElementString("VerticalAlign", "Middle")

                                                                                        .WriteStartElement("BorderColor")
                                                                                        .WriteElementString("Default", GetHTMLColor(TableColumnHeaderStyle.Border.Color))
                                                                                        .WriteEndElement()  'kraj od bordercolor

                                                                                        .WriteStartElement("BorderStyle")
                                                                                        .WriteElementString("Default", "Solid")
                                                                                        .WriteEndElement()  'kraj od borderstyle

                                                                                        .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor(CubePlayerDashboardDataSource.CubePlayerResultsTableSource))

                                                                                        If Not IsEmptyColor(TableColumnHeaderStyle.ForeColor) = True Then
                                                                                            .WriteElementString("Color", GetHTMLColor(TableColumnHeaderStyle.ForeColor))
                                                                                        End If


                                                                                        .WriteEndElement() 'kraj od style

                                                                                        .WriteEndElement() 'kraj od textbox
                                                                                        .WriteEndElement() 'kraj od reportitems
                                                                                        .WriteEndElement()  'closes staticrow
                                                                                    Next

                                                                                    .WriteEndElement() 'closes staticrows
                                                                                    .WriteEndElement()  'closes RowGrouping
                                                                                Else

                                                                                    ' With measures on columns and no column-dimension
                                                                                    ' fields, nothing above has written a RowGrouping.
                                                                                    ' This 0cm-wide placeholder with an empty textbox
                                                                                    ' makes sure RowGroupings is never empty. With
                                                                                    ' measures on rows, the static measure rows already
                                                                                    ' fill that role.
                                                                                    If ColumnDimensionsTableFields.Count = 0 Then

                                                                                        ' The placeholder is 0cm wide, so it takes no
                                                                                        ' visible width.
                                                                                        .WriteStartElement("RowGrouping")
                                                                                        .WriteElementString("Width", "0cm")

                                                                                        .WriteStartElement("StaticRows")
                                                                                        .WriteStartElement("StaticRow")
                                                                                        .WriteStartElement("ReportItems")
                                                                                        .WriteStartElement("Textbox")
                                                                                        ' The placeholder's textbox name has no field
                                                                                        ' prefix. It stays unique through the group counter
                                                                                        ' and the panel's item name alone.
                                                                                        .WriteAttributeString("Name", "GroupG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))


                                                                                        .WriteElementString("Value", "")

                                                                                        .WriteStartElement("Style")
                                                                                        .WriteElementString("FontFamily", CubePlayerDashboardDataSource.CubePlayerResultsTableSource.GridQueryControl.Font.FontFamily.Name)
                                                                                        ' Like the corner, the placeholder uses FONTSIZE
                                                                                        ' with the panel grid's font family.
                                                                                        .WriteElementString("FontSize", FONTSIZE)
                                                                                        .WriteElementString("VerticalAlign", "Middle")

                                                                                        .WriteStartElement("BorderColor")
                                                                                        ' The border is the fixed LightGrey of the matrix
                                                                                        ' outline, not a grid style colour.
                                                                                        .WriteElementString("Default", "LightGrey")
                                                                                        .WriteEndElement()  'kraj od bordercolor

                                                                                        .WriteStartElement("BorderStyle")
                                                                                        .WriteElementString("Default", "Solid")
                                                                                        .WriteEndElement()  'kraj od borderstyle

                                                                                        ' The background matches the corner's, from the same
                                                                                        ' row header colour call.
                                                                                        .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(CubePlayerDashboardDataSource.CubePlayerResultsTableSource))

                                                                                        .WriteEndElement() 'kraj od style

                                                                                        .WriteEndElement() 'kraj od textbox
                                                                                        .WriteEndElement() 'kraj od reportitems
                                                                                        .WriteEndElement()  'closes staticrow
                                                                                        .WriteEndElement() 'closes staticrows
                                                                                        .WriteEndElement()  'closes RowGrouping

                                                                                    End If

                                                                                End If

                                                                                .WriteEndElement() 'kraj od rowgroupings

                                                                                ' Closes the matrix. A chart, if there is one,
                                                                                ' follows as a sibling item in ReportItems.
                                                                                .WriteEndElement() 'kraj od matrix
                                                                                'Kraj od matrix / tabela

                                                                                If CubePlayerDashboardDataSource.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.PanelTypeChart Then

                                                                                    ' These defaults stand unless the mapping below
                                                                                    ' changes them. A chart is written only for chart
                                                                                    ' panels, right after that panel's matrix and using
                                                                                    ' the same DataSet.
                                                                                    Dim ChartType As String = "Column"
                                                                                    Dim ChartSubType As String = "Plain"

                                                                                    'grafikot pocetok

                                                                                    .WriteStartElement("Chart")

                                                                                    ' The chart name uses the same counter and item
                                                                                    ' suffix as the matrix, with its own prefix so the
                                                                                    ' two report items do not clash.
                                                                                    .WriteAttributeString("Name", "C1G" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                    ' Each chart also starts on a new page.
                                                                                    .WriteElementString("PageBreakAtStart", "true")

                                                                                    ' Uses the same running offset as the matrices, so
                                                                                    ' the chart goes 10cm below its matrix and the next
                                                                                    ' item moves down another 10cm.
                                                                                    If TempValue = 0 Then
                                                                                        .WriteElementString("Top", "0cm")
                                                                                    Else
                                                                                        .WriteElementString("Top", TempValue.ToString & "cm")
                                                                                    End If

                                                                                    'Top count
                                                                                    TempValue += 10
                                                                                    ' The chart is 10cm high, equal to the step added to
                                                                                    ' the running offset.
                                                                                    .WriteElementString("Height", "10cm")
                                                                                    ' The chart is 19cm wide, the same as the matrices.
                                                                                    .WriteElementString("Width", "19cm")


                                                                                    'titlot pocetok

                                                                                    .WriteStartElement("Title")

                                                                                    ' The title and the static series label both use the
                                                                                    ' graph name of the panel's 2D graph source, not the
                                                                                    ' panel's item name.
                                                                                    .WriteElementString("Caption", CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.GraphName)

                                                                                    ' The title takes its font family from the on-screen
                                                                                    ' chart control and is bold.
                                                                                    .WriteStartElement("Style")

                                                                                    .WriteElementString("FontFamily", CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.FontFamily.Name)
                                                                                    .WriteElementString("FontWeight", "Bold")

                                                                                    .WriteEndElement() 'kraj od style

                                                                                    .WriteEndElement()  'kraj od titlot


                                                                                    'titlot kraj


                                                                                    .WriteElementString("Palette", "Default")

                                                                                    ' The chart reads the same DataSet as the panel's
                                                                                    ' matrix.
                                                                                    .WriteElementString("DataSetName", "SetG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))

                                                                                    .WriteStartElement("Style")

                                                                                    ' Every chart gets a white background.
                                                                                    .WriteElementString("BackgroundColor", "White")

                                                                                    .WriteEndElement() 'kraj od style

                                                                                    'legend pocetok

                                                                                    If CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Visible = True Then


                                                                                        ' The legend is written only when the on-screen
                                                                                        ' chart shows one. Otherwise it is left out, and the
                                                                                        ' report's own default for the legend applies.
                                                                                        .WriteStartElement("Legend")

                                                                                        .WriteElementString("Visible", "true")

                                                                                        .WriteStartElement("Style")

                                                                                        .WriteStartElement("BorderStyle")
                                                                                        .WriteElementString("Default", "Solid")
                                                                                        .WriteEndElement()  'kraj od borderstyle

                                                                                        .WriteEndElement() 'kraj od style

                                                                                        ' The legend is placed at the right and centred
                                                                                        ' vertically.
                                                                                        .WriteElementString("Position", "RightCenter")

                                                                                        .WriteEndElement() 'kraj od legend

                                                                                    End If


                                                                                    ' Only the first chart group of the control decides
                                                                                    ' the type and stacking. Bar maps to Column, Polar
                                                                                    ' and Radar map to Column, XYPlot maps to Line, and
                                                                                    ' any type not listed also becomes Column.
                                                                                    Select Case CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartType

                                                                                        Case Chart2DTypeEnum.Area

                                                                                            ChartType = "Area"

                                                                                        Case Chart2DTypeEnum.Bar

                                                                                            ChartType = "Column"

                                                                                        Case Chart2DTypeEnum.Bubble

                                                                                            ChartType = "Bubble"

                                                                                        Case Chart2DTypeEnum.Candle

                                                                                            ChartType = "Candle"

                                                                                        Case Chart2DTypeEnum.Gantt

                                                                                            ChartType = "Gantt"

                                                                                        Case Chart2DTypeEnum.HiLo

                                                                                            ChartType = "HiLo"

                                                                                        Case Chart2DTypeEnum.HiLoOpenClose

                                                                                            ChartType = "HiLoOpenClose"

                                                                                        Case Chart2DTypeEnum.Histogram

                                                                                            ChartType = "Histogram"

                                                                                        Case Chart2DTypeEnum.Pie

                                                                                            ChartType = "Pie"

                                                                                        Case Chart2DTypeEnum.Polar

                                                                                            ChartType = "Column"

                                                                                        Case Chart2DTypeEnum.Radar

                                                                                            ChartType = "Column"

                                                                                        Case Chart2DTypeEnum.Step

                                                                                            ChartType = "Step"

                                                                                        Case Chart2DTypeEnum.XYPlot

                                                                                            ChartType = "Line"

                                                                                        Case Else

                                                                                            ChartType = "Column"

                                                                                    End Select

                                                                                    ' Stacking is copied from the first chart group. A
                                                                                    ' stacked on-screen chart becomes the "Stacked"
                                                                                    ' subtype.
                                                                                    If CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).Stacked = True Then
                                                                                        ChartSubType = "Stacked"
                                                                                    Else
                                                                                        ChartSubType = "Plain"
                                                                                    End If

                                                                                    ' A pie is always written as "Plain", even when the
                                                                                    ' on-screen chart group is stacked.
                                                                                    If ChartType = "Pie" Then
                                                                                        ChartSubType = "Plain"
                                                                                    End If

                                                                                    .WriteElementString("Type", ChartType)

                                                                                    .WriteElementString("Subtype", ChartSubType)

                                                                                    ' ThreeDProperties is always written, and only its
                                                                                    ' contents depend on Show3D.
                                                                                    .WriteStartElement("ThreeDProperties")
                                                                                    ' Rotation and inclination are written only when 3D
                                                                                    ' display is on. The rotation comes from
                                                                                    ' Show3DRotation and the inclination from
                                                                                    ' Show3DDepth. Shading and wall thickness are
                                                                                    ' written either way.
                                                                                    If CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.Show3D = True Then
                                                                                        .WriteElementString("Enabled", "true")
                                                                                        .WriteElementString("Rotation", CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.Show3DRotation.ToString)
                                                                                        .WriteElementString("Inclination", CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.Show3DDepth.ToString)
                                                                                    End If
                                                                                    .WriteElementString("Shading", "Simple")
                                                                                    .WriteElementString("WallThickness", "10")
                                                                                    .WriteEndElement()

                                                                                    'plotarea pocetok

                                                                                    .WriteStartElement("PlotArea")

                                                                                    ' Every chart's plot area has a solid border and a
                                                                                    ' light grey background.
                                                                                    .WriteStartElement("Style")

                                                                                    .WriteStartElement("BorderStyle")
                                                                                    .WriteElementString("Default", "Solid")
                                                                                    .WriteEndElement()
                                                                                    .WriteElementString("BackgroundColor", "LightGrey")

                                                                                    .WriteEndElement() 'kraj od style

                                                                                    .WriteEndElement() 'kraj od plotarea
                                                                                    'plotarea kraj

                                                                                    'category axis pocetok

                                                                                    .WriteStartElement("CategoryAxis")

                                                                                    .WriteStartElement("Axis")

                                                                                    ' The category axis title is a fixed literal string,
                                                                                    ' the same for every chart. It does not come from
                                                                                    ' the panel or its levels.
                                                                                    .WriteElementString("Title", "Naslov od category axis")

                                                                                    'majorgridlines pocetok
                                                                                    .WriteStartElement("MajorGridLines")

                                                                                    ' ShowGridLines is written only when X-axis grid
                                                                                    ' lines are on. When they are off the element is
                                                                                    ' left out, so the report default applies. The minor
                                                                                    ' grid lines follow the same X-axis setting.
                                                                                    If CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.GridLinesAxisX = True Then
                                                                                        .WriteElementString("ShowGridLines", "true")
                                                                                    End If

                                                                                    .WriteStartElement("Style")
                                                                                    .WriteStartElement("BorderStyle")
                                                                                    .WriteElementString("Default", "Solid")
                                                                                    .WriteEndElement()  'kraj od borderstyle
                                                                                    .WriteEndElement() 'kraj od style

                                                                                    .WriteEndElement() 'kraj od majorgridlines

                                                                                    'majorgridlines kraj

                                                                                    .WriteStartElement("MinorGridLines")
                                                                                    If CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.GridLinesAxisX = True Then
                                                                                        .WriteElementString("ShowGridLines", "true")
                                                                                    End If
                                                                                    .WriteStartElement("Style")
                                                                                    .WriteStartElement("BorderStyle")
                                                                                    .WriteElementString("Default", "Solid")
                                                                                    .WriteEndElement()  'kraj od borderstyle
                                                                                    .WriteEndElement() 'kraj od style
                                                                                    .WriteEndElement() 'kraj od minorgridlines


                                                                                    ' Tick marks sit outside the axis, and the category
                                                                                    ' axis minimum is 0.
                                                                                    .WriteElementString("MajorTickMarks", "Outside")
                                                                                    .WriteElementString("Min", "0")

                                                                                    .WriteElementString("Visible", "true")


                                                                                    .WriteEndElement() 'kraj od axis

                                                                                    'kraj od categoryaxis

                                                                                    .WriteEndElement()

                                                                                    'value axis pocetok

                                                                                    .WriteStartElement("ValueAxis")

                                                                                    .WriteStartElement("Axis")

                                                                                    ' The value axis title is also a fixed literal, not
                                                                                    ' tied to the plotted measure.
                                                                                    .WriteElementString("Title", "Title od value axis")


                                                                                    .WriteStartElement("MajorGridLines")
                                                                                    ' The value axis grid lines, both major and minor,
                                                                                    ' follow the Y-axis setting in the same way.
                                                                                    If CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.GridLinesAxisY = True Then
                                                                                        .WriteElementString("ShowGridLines", "true")
                                                                                    End If
                                                                                    .WriteStartElement("Style")
                                                                                    .WriteStartElement("BorderStyle")
                                                                                    .WriteElementString("Default", "Solid")
                                                                                    .WriteEndElement()  'kraj od borderstyle
                                                                                    .WriteEndElement() 'kraj od style

                                                                                    .WriteEndElement() 'kraj od majorgridlines

                                                                                    .WriteStartElement("MinorGridLines")
                                                                                    If CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.GridLinesAxisY = True Then
                                                                                        .WriteElementString("ShowGridLines", "true")
                                                                                    End If
                                                                                    .WriteStartElement("Style")
                                                                                    .WriteStartElement("BorderStyle")
                                                                                    .WriteElementString("Default", "Solid")
                                                                                    .WriteEndElement()  'kraj od borderstyle
                                                                                    .WriteEndElement() 'kraj od style
                                                                                    .WriteEndElement() 'kraj od minorgridlines

                                                                                    .WriteElementString("MajorTickMarks", "Outside")
                                                                                    .WriteElementString("Min", "0")
                                                                                    ' Together with Min 0, the value axis starts at zero
                                                                                    ' and keeps a margin above the largest value.
                                                                                    .WriteElementString("Margin", "true")

                                                                                    .WriteElementString("Visible", "true")
                                                                                    .WriteElementString("Scalar", "true")


                                                                                    .WriteEndElement() 'kraj od axis

                                                                                    .WriteEndElement() 'kraj od valueaxis
                                                                                    'value axis kraj


                                                                                    .WriteStartElement("SeriesGroupings") 'pocetok od seriesgroups

                                                                                    ' Series groupings use the same column-name levels
                                                                                    ' and field names as the matrix's row groupings.
                                                                                    ' Each level becomes a nested dynamic series
                                                                                    ' labelled with its field value.
                                                                                    If ColumnDimensionsTableFields.Count > 0 Then

                                                                                        ' One series grouping is written per column-name
                                                                                        ' level, in the same order as the matrix row
                                                                                        ' groupings.
                                                                                        For RowNameUniqueName As Integer = 0 To ColumnDimensionsTableFields.Count - 1

                                                                                            Dim nelkiClass3 As Level
                                                                                            nelkiClass3 = Nothing

                                                                                            ' The same lookup on the parallel list. A level that
                                                                                            ' is not found gets no series grouping.
                                                                                            nelkiClass3 = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName( _
                                                                                                                                                                                                                                            ColumnNamesUniqueNames(RowNameUniqueName))

                                                                                            If Not nelkiClass3 Is Nothing Then

                                                                                                .WriteStartElement("SeriesGrouping")
                                                                                                .WriteStartElement("DynamicSeries")
                                                                                                .WriteStartElement("Grouping")
                                                                                                ' Series grouping names add "ChartSeriesGroupG" to
                                                                                                ' the field name. This keeps them apart from the
                                                                                                ' matrix's "_GroupG" grouping names for the same
                                                                                                ' field.
                                                                                                .WriteAttributeString("Name", ColumnDimensionsTableFields(RowNameUniqueName) & "ChartSeriesGroupG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))
                                                                                                .WriteStartElement("GroupExpressions")
                                                                                                ' Series are grouped by the field value and labelled
                                                                                                ' with it, so there is one series per member
                                                                                                ' caption.
                                                                                                .WriteElementString("GroupExpression", "=Fields!" & ColumnDimensionsTableFields(RowNameUniqueName) & ".Value")
                                                                                                .WriteEndElement() 'kraj od groupexpressions
                                                                                                .WriteEndElement() 'kraj od grouping
                                                                                                .WriteElementString("Label", "=Fields!" & ColumnDimensionsTableFields(RowNameUniqueName) & ".Value")
                                                                                                .WriteEndElement() 'kraj od dynamicseries
                                                                                                .WriteEndElement() 'kraj od seriesgrouping

                                                                                            End If

                                                                                        Next RowNameUniqueName

                                                                                    End If

                                                                                    ' The static series is always written, even when
                                                                                    ' there are no dynamic series, so the chart always
                                                                                    ' has at least one series grouping. It is labelled
                                                                                    ' with the graph name.
                                                                                    .WriteStartElement("SeriesGrouping") 'pocetok od seriesgrouping
                                                                                    .WriteStartElement("StaticSeries")
                                                                                    .WriteStartElement("StaticMember")
                                                                                    .WriteElementString("Label", CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.GraphName)
                                                                                    .WriteEndElement() 'kraj od staticmember
                                                                                    .WriteEndElement() 'kraj od staticseries
                                                                                    .WriteEndElement() 'kraj od seriesgrouping



                                                                                    .WriteEndElement() 'kraj od seriesgroupings

                                                                                    .WriteStartElement("CategoryGroupings") 'pocetok od categorygroupings

                                                                                    ' Category groupings use the row-name levels,
                                                                                    ' mirroring the matrix's column groupings, so the
                                                                                    ' categories run in the same order as the matrix
                                                                                    ' columns.
                                                                                    If RowDimensionsTableFields.Count > 0 Then


                                                                                        ' Loops over the row-side fields, using one index
                                                                                        ' into both parallel lists.
                                                                                        For ColumnNameUniqueName As Integer = 0 To RowDimensionsTableFields.Count - 1

                                                                                            Dim nelkiClass3 As Level = Nothing
                                                                                            nelkiClass3 = CubePlayerDashboardDataSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName( _
                                                                                                                                                                                                                                            RowNamesUniqueNames(ColumnNameUniqueName))

                                                                                            If Not nelkiClass3 Is Nothing Then

                                                                                                .WriteStartElement("CategoryGrouping") 'pocetok od categorygrouping
                                                                                                .WriteStartElement("DynamicCategories")   'pocetok od dynamiccategories
                                                                                                .WriteStartElement("Grouping")   'pocetok od grouping
                                                                                                ' Category grouping names use the same
                                                                                                ' "ChartSeriesGroupG" infix as the series groupings,
                                                                                                ' but are built from the row-side field names.
                                                                                                .WriteAttributeString("Name", RowDimensionsTableFields(ColumnNameUniqueName) & "ChartSeriesGroupG" & RedefinedCounter.ToString & GetValidName(CubePlayerDashboardDataSource.QueryDashBoardPanel.ItemName))
                                                                                                .WriteStartElement("GroupExpressions")  'pocetok od groupexpressions
                                                                                                .WriteElementString("GroupExpression", "=Fields!" & RowDimensionsTableFields(ColumnNameUniqueName) & ".Value")
                                                                                                .WriteEndElement()  'kraj od groupexpressions
                                                                                                .WriteEndElement()  'kraj od grouping

                                                                                                ' Each category is labelled with its member caption
                                                                                                ' through the field value.
                                                                                                .WriteElementString("Label", "=Fields!" & RowDimensionsTableFields(ColumnNameUniqueName) & ".Value")
                                                                                                .WriteEndElement()  'kraj od dynamiccategories
                                                                                                .WriteEndElement() 'kraj od categorygrouping

                                                                                            End If

                                                                                        Next ColumnNameUniqueName

                                                                                    End If

                                                                                    .WriteEndElement()  'kraj od categorygroupings

                                                                                    'grafic data pocetok
                                                                                    .WriteStartElement("ChartData")

                                                                                    'point
                                                                                    .WriteStartElement("ChartSeries")
                                                                                    .WriteStartElement("DataPoints")

                                                                                    .WriteStartElement("DataPoint")

                                                                                    .WriteStartElement("DataValues")

                                                                                    .WriteStartElement("DataValue")
                                                                                    ' The plotted value is the sum of the field named
                                                                                    ' GetValidName(GraphName). Only measure fields are
                                                                                    ' named from captions, so this resolves only when a
                                                                                    ' measure's caption gives the same valid name as the
                                                                                    ' graph name.
                                                                                    .WriteElementString("Value", "=Sum(Fields!" & GetValidName(CubePlayerDashboardDataSource.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.GraphName) & ".Value)")
                                                                                    .WriteEndElement()  'kraj od datavalue

                                                                                    .WriteEndElement()  'kraj od datavalues

                                                                                    ' DataLabel and Marker are written as empty
                                                                                    ' elements.
                                                                                    .WriteElementString("DataLabel", "")
                                                                                    .WriteElementString("Marker", "")

                                                                                    .WriteEndElement()  'kraj od datapoint

                                                                                    .WriteEndElement()  'kraj od datapoints

                                                                                    .WriteEndElement()  'kraj od chartseries

                                                                                    .WriteEndElement()  'kraj od chartdata

                                                                                    ' Closes the chart. The next panel's items follow in
                                                                                    ' the same ReportItems.
                                                                                    .WriteEndElement()  'kraj od chart

                                                                                End If

                                                                                ' grafikot kraj

                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                    Next MySmartPanel

                                                End If

                                            Next MySmartPanelGroup

                                            ' Closes ReportItems, Body and Report in that order.
                                            ' Every start element above must be matched before
                                            ' this point, or these calls close the wrong elements.
                                            .WriteEndElement() 'kraj od reportitems

                                            .WriteEndElement() 'kraj od body
                                            .WriteEndElement() 'kraj od report

                                            ' Flush moves any text still buffered in the writer
                                            ' into the memory stream. Without it, the copy to the
                                            ' file below could miss the end of the document.
                                            .Flush()
                                        End With

                                        ' These are set only after the document is complete in
                                        ' memory.
                                        Dim currentDirectory As String = ""
                                        Dim filePath As String = ""
                                        Dim di As DirectoryInfo
                                        Dim fi As FileStream

                                        ' The file takes its name from the dashboard item's name,
                                        ' characters not allowed in file names replaced by
                                        ' underscores, not passed through GetValidName.
                                        ' MyItemName is assigned here, so when the method fails
                                        ' earlier the caller's value is unchanged.
                                        MyItemName = CType(Me.Tag, QueryDashBoard).ItemName

                                        ' A new GUID folder for each call keeps files from
                                        ' separate mailings apart, even when dashboards share an
                                        ' item name.
                                        currentDirectory = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GuidHelper.GetGUID(False, True)

                                        ' Every character that GetInvalidFileNameChars reports
                                        ' splits the name, and the pieces are joined with "_". For
                                        ' example "Q1/Sales" gives "Q1_Sales.xml", and "a<>b"
                                        ' gives "a__b.xml".
                                        filePath = currentDirectory & "\" & String.Join("_", MyItemName.Split(GetInvalidFileNameChars())) & ".xml"

                                        ' Determine whether the directory exists.
                                        di = New DirectoryInfo(currentDirectory)
                                        ' A folder with this GUID name is not expected to exist
                                        ' yet. If it does, it is deleted with all its contents and
                                        ' then recreated empty.
                                        If di.Exists Then
                                            di.Delete(True)
                                        End If
                                        di.Create()

                                        ' FileMode.Create overwrites any file with the same name,
                                        ' which can only be there if it was written into this
                                        ' folder after it was recreated.
                                        fi = New FileStream(filePath, FileMode.Create)

                                        ' The Finally closes the file even when the copy fails.
                                        ' The error then still reaches the outer Catch.
                                        Try
                                            ' WriteTo copies the memory stream's whole buffer,
                                            ' whatever its current position, so there is no need to
                                            ' rewind after writing.
                                            xmlString.WriteTo(fi)
                                        Finally
                                            ' The file is closed before the path is returned, so the
                                            ' caller can open or attach it at once.
                                            fi.Close()
                                        End Try
                                        ' The memory stream is released only after its bytes are
                                        ' in the file.
                                        xmlString.Close()

                                        ' A successful build returns here with the full path and
                                        ' never reaches Exit_Module.
                                        Return filePath

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Catch Exception As Exception
                ' Any error while building or saving the report is shown to the user, and the
                ' method then returns an empty string instead of a path. Part of a file may
                ' already exist in the new folder.
                MessageBox.Show(Exception.Message, Exception.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' The jump lands on the label just after End Try, which resets the cursor and
                ' returns an empty string.
                GoTo Exit_Module
            End Try

' Reached from the Catch, and also by falling out of the Try when any guard fails.
Exit_Module:

            ' Only the empty-result paths reach this line. A successful return leaves the method
            ' earlier, so this cursor reset does not run on success.
            FormMain.MainForm.Cursor = Cursors.Default
            ' An empty string tells the caller that no report file was produced.
            Return ""

        End Function

    End Class

End Namespace
