' Turns the dashboard shown on this form into a Reporting Services report definition and offers to
' publish it. Panels are visited group by group. Each panel whose first control is a dashboard
' data source with a loaded cell set yields a data source, a data set and a matrix, and graph
' panels also yield a chart. Grid cell styles and chart control settings become report Style
' elements through the form's color, font and name helpers. The XML is built in one memory stream,
' copied to a local file and then handed to the chosen server. Option Strict Off permits the
' implicit Integer to String assignments in the chart sizing code.
Option Strict Off

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
    Implements GarroTix.Utility.Documents.ISavableDocument

#Region "Submit to Reporting Services"
  ''' <summary>
  ''' Builds the report definition in memory in three passes over the same panels: data sources,
  ''' then data sets, then report items. Each pass derives element names from the group index and
  ''' the panel's ItemName. A data set or matrix refers to its data source or data set only by that
  ''' derived name, so the three passes must keep the same filters and the same naming. The XML is
  ''' then saved to a fresh folder and, if the dialog returns a server, published there.
  ''' </summary>
  Friend Sub OnExportToReportingServices()
    ' The guards, the XML building, the file copy and the publish step all sit inside this Try. An
    ' exception anywhere before publishing therefore shows one error box and skips everything
    ' after the failing step, including the server dialog.
    Try
      ' Each guard returns without a message, so nothing is exported or shown when there are no
      ' panel groups, print preview is off, or the Tag is not a QueryDashBoard.
      If Me.MainPanelGroup Is Nothing Then Return
      ' A Return inside the Try leaves the method at once. On these guard paths the cursor line
      ' after End Try is never reached, so the cursor keeps whatever value it had before.
      If Me.MainPanelGroup.SmartPanelGroups Is Nothing Then Return
      ' Without this check, an empty collection would still produce a report whose DataSources,
      ' DataSets and ReportItems elements are all empty.
      If Me.MainPanelGroup.SmartPanelGroups.Count <= 0 Then Return
      If Me.IsPrintPreviewEnabled = False Then Return
      If Me.Tag Is Nothing Then Return
      ' GetType Is compares the exact runtime type, so a Tag holding an object derived from
      ' QueryDashBoard also ends the export. The same Tag is cast to QueryDashBoard after the XML
      ' is built to read the default report name, and this check keeps that cast from failing.
      If Me.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard) = False Then Return

      ' Holds the text returned by GetFontSize for the form's grid font. It is read once, before
      ' any panel is visited, and written unchanged as FontSize in the corner textbox and the
      ' placeholder row textbox.
      Dim lFontHeight As String
      ' The font size of this form's grid is used for the corner textbox and for the placeholder
      ' row, not the font of each individual panel.
      lFontHeight = GetFontSize(Me.CubePlayerResultsTableSource.GridQueryControl.Font)

      ' The whole report is built in this stream. Its bytes are used twice, first copied to the
      ' local file and then passed to CreateReport as an array, so the stream stays open until the
      ' last step of the method.
      Dim lMemoryStream As System.IO.MemoryStream = New System.IO.MemoryStream
      ' A Nothing encoding makes the writer produce UTF-8, which matches the encoding named in the
      ' declaration written by hand below.
      Dim lXMLTextWriter = New System.Xml.XmlTextWriter(lMemoryStream, Nothing)

      ' Every call that starts with a dot inside this With goes to the writer. Each
      ' WriteStartElement must be matched by exactly one WriteEndElement in the same branch,
      ' because each end call closes whatever element is innermost at that moment. One missing or
      ' extra call shifts every element after it.
      With lXMLTextWriter
        ' Indented formatting only adds whitespace between elements. Text written with
        ' WriteElementString is escaped by the writer, so characters such as & or < in MDX or
        ' captions come out as entities.
        .Formatting = System.Xml.Formatting.Indented
        ' The declaration is written as a processing instruction so that it names utf-8
        ' explicitly.
        .WriteProcessingInstruction("xml", "version=" + ChrW(34) + "1.0" + ChrW(34) + " encoding=" + ChrW(34) + "utf-8" + ChrW(34))
        ' The Report element stays open until the three WriteEndElement calls after the last pass.
        ' All page settings below are its direct children.
        .WriteStartElement("Report")
        ' The default and rd namespaces come from the main form. Every element name written below
        ' has to be valid for the schema those namespaces select.
        .WriteAttributeString("xmlns", FormMain.MainForm.Reportxmlns)
        ' The rd prefix declared here is the one used by the rd:TypeName element written for each
        ' measure field in the data set pass.
        .WriteAttributeString("xmlns:rd", FormMain.MainForm.Reportxmlns_rd)
        ' A4 portrait, 21 by 29.7 cm, with 1 cm margins on every side.
        .WriteElementString("PageWidth", "21cm")
        .WriteElementString("PageHeight", "29.7cm")
        ' 27.7 cm is the 29.7 cm page height less the 1 cm top and bottom margins.
        .WriteElementString("InteractiveHeight", "27.7cm")
        .WriteElementString("TopMargin", "1cm")
        .WriteElementString("BottomMargin", "1cm")
        .WriteElementString("LeftMargin", "1cm")
        .WriteElementString("RightMargin", "1cm")
        ' The language is the expression "=User.Language", so numbers and dates are formatted in
        ' the reader's own language.
        .WriteElementString("Language", "=User.Language")
        ' The report width is the full 21 cm page width, while each matrix below is given 19 cm.
        .WriteElementString("Width", "21cm")

        ' First pass. DataSources is opened even when no panel qualifies, and in that case it
        ' closes empty.
        .WriteStartElement("DataSources")

        ' These three variables are declared once and reused by all three passes. Each pass
        ' assigns them again as it walks the groups.
        Dim lSmartPanelGroup As GarroTix.Controls.SmartPanel.SmartPanelViewer
        Dim lSmartPanel As GarroTix.Controls.SmartPanel.SmartPanel
        Dim lQueryDashBoardSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource
        ' lI counts every group, including groups that contribute nothing, so a given group gets
        ' the same number in every pass. Names built from it, such as "DSG" & lI & name, stay
        ' unique only while a group's panels have distinct ItemName values after GetValidName. Two
        ' panels in one group with the same name give duplicate element names.
        Dim lI As Integer = 0

        ' Groups, and panels within a group, are visited in collection order. The data set and
        ' report item passes walk the same collections in the same order, which is what lets names
        ' built from lI and ItemName match across passes.
        For Each lSmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups
          ' Incremented before any panel is checked, so the first group is 1 and a group whose
          ' panels are all skipped still uses up its number. For example, a panel in the third
          ' group yields DSG3 followed by the panel's valid name.
          lI = lI + 1
          ' An empty group writes nothing, but it has already been counted above.
          If lSmartPanelGroup.SmartPanels.Count > 0 Then
            For Each lSmartPanel In lSmartPanelGroup.SmartPanels
              ' A panel with no child controls is skipped. A panel whose first control is of
              ' another type is skipped by the next test, even if a later control would match.
              If lSmartPanel.Controls.Count > 0 Then
                ' The type check uses GetType Is, so it matches this exact type and not a
                ' subclass. Only the first control of each panel is inspected.
                If lSmartPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                  ' The cast cannot fail here, because the exact runtime type was checked on the
                  ' line above.
                  lQueryDashBoardSource = CType(lSmartPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                  ' These four Nothing checks are repeated in the data set pass and the report
                  ' item pass. If one pass skips a panel that another pass keeps, a DataSet points
                  ' to a DataSource that was never written, or a Matrix points to a missing
                  ' DataSet.
                  If lQueryDashBoardSource.CubePlayerResultsTableSource Is Nothing = False Then
                    If lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult Is Nothing = False Then
                      If lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing = False Then
                        If lQueryDashBoardSource.QueryDashBoardPanel Is Nothing = False Then
                          ' One DataSource element per qualifying panel.
                          .WriteStartElement("DataSource")
                          ' For group 2 and a panel whose ItemName gives Sales after GetValidName,
                          ' the name is DSG2Sales. The data set pass writes this same string as
                          ' DataSourceName, so any change to the prefix or to the order of the
                          ' parts must be made in both places.
                          .WriteAttributeString("Name", "DSG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName))
                          .WriteStartElement("ConnectionProperties")
                          ' The provider is fixed as OLEDB for every data source, whatever cube or
                          ' connection string the panel uses.
                          .WriteElementString("DataProvider", "OLEDB")
                          ' The connection string comes from the database of the cube the panel
                          ' queries. Each panel gets its own data source, even when several panels
                          ' share a connection string.
                          .WriteElementString("ConnectString", lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Database.ConnectionString)
                          ' Integrated security makes the report server connect as the reader's
                          ' Windows account.
                          .WriteElementString("IntegratedSecurity", "true")
                          ' These two calls close ConnectionProperties and then DataSource, in
                          ' that order.
                          .WriteEndElement()
                          .WriteEndElement()
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            Next
          End If
        Next

        ' Closes DataSources. The writer is back at the Report level, where DataSets opens next.
        .WriteEndElement()

        ' These lists are shared by every panel and emptied before each one is used.
        Dim lRowFields As New GarroTix.Strings.CPStrings
        ' lRowFields and lColFields receive the field names that GetReportServiceMdx reports for
        ' each axis. Each entry is later expanded into one or more level unique names by
        ' ExtractColumnLevels or ExtractRowLevels.
        Dim lColFields As New GarroTix.Strings.CPStrings
        ' The Source lists keep each resolved level's unique name. The report item pass uses them
        ' to call LevelFromUniqueName again and read the level type, caption and hierarchy member.
        Dim lRowFieldsSource As New GarroTix.Strings.CPStrings
        Dim lColFieldsSource As New GarroTix.Strings.CPStrings

        ' lMdx and lMember are reused for every panel and reset to an empty string before each
        ' assignment.
        Dim lMdx As String = ""
        Dim lMember As String = ""

        ' The Parent lists hold the derived field names. This is the exact text that appears in
        ' Fields!name.Value expressions in groupings, headers and chart groupings.
        Dim lRowFieldsParent As New GarroTix.Strings.CPStrings
        Dim lColFieldsParent As New GarroTix.Strings.CPStrings

        ' Second pass. It uses the same group numbering and the same four checks as the first
        ' pass, so every DataSet it writes has a matching DataSource.
        .WriteStartElement("DataSets")

        ' Reset to 0 so this pass numbers the groups exactly as the data source pass did.
        lI = 0
        For Each lSmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups
          lI = lI + 1
          If lSmartPanelGroup.SmartPanels.Count > 0 Then
            For Each lSmartPanel In lSmartPanelGroup.SmartPanels
              If lSmartPanel.Controls.Count > 0 Then
                If lSmartPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                  lQueryDashBoardSource = CType(lSmartPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                  If lQueryDashBoardSource.CubePlayerResultsTableSource Is Nothing = False Then
                    If lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult Is Nothing = False Then
                      If lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing = False Then
                        If lQueryDashBoardSource.QueryDashBoardPanel Is Nothing = False Then

                          'FILL LEVEL COLLECTION

                          lColFields.Clear()
                          lRowFields.Clear()

                          lColFieldsParent.Clear()
                          lColFieldsSource.Clear()

                          lRowFieldsParent.Clear()
                          lRowFieldsSource.Clear()

                          lMdx = ""
                          ' The field lists are filled as a side effect of this call, alongside
                          ' the MDX it returns. They are cleared just above so fields from the
                          ' previous panel do not carry over into this one.
                          lMdx = lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.GetReportServiceMdx(lColFields, lRowFields)

                          ' One DataSet per qualifying panel. Its Query child is written first,
                          ' then its Fields child.
                          .WriteStartElement("DataSet")
                          ' The Matrix, and for graph panels also the Chart, give this SetG name
                          ' as DataSetName in the report item pass.
                          .WriteAttributeString("Name", "SetG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName))
                          ' <Query>
                          .WriteStartElement("Query")
                          ' The MDX returned above is written as the command text with no changes
                          ' other than the writer's escaping of XML special characters.
                          .WriteElementString("CommandText", lMdx)
                          ' Must equal the Name given to this panel's DataSource in the first
                          ' pass. With the same lI and ItemName the two strings are identical.
                          .WriteElementString("DataSourceName", "DSG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName))
                          .WriteEndElement() '</Query>
                          '<Fields>
                          .WriteStartElement("Fields")

                          ' Loop indexes shared by the column loop and the row loop below. Each
                          ' For resets them.
                          Dim lFieldIndex1 As Integer
                          Dim lFieldIndex2 As Integer

                          ' A fresh list replaces lColLevels or lRowLevels for every field, so the
                          ' levels of one field never mix with those of the next.
                          Dim lColLevels As GarroTix.Strings.CPStrings
                          Dim lRowLevels As GarroTix.Strings.CPStrings

                          ' An empty column list writes no column Fields and leaves the column
                          ' Parent and Source lists empty. The matrix then gets no dynamic column
                          ' groupings.
                          If lColFields.Count > 0 Then
                            For lFieldIndex1 = 0 To lColFields.Count - 1

                              lColLevels = New GarroTix.Strings.CPStrings

                              ' The same flags are passed here and in the report item pass, so
                              ' both passes expand a field into the same levels.
                              lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.ExtractColumnLevels(lColFields(lFieldIndex1), lColLevels, False, True)

                              ' A field that expands to no levels contributes nothing to the data
                              ' set.
                              If lColLevels.Count > 0 Then
                                For lFieldIndex2 = 0 To lColLevels.Count - 1
                                  Dim lLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

                                  ' A level that LevelFromUniqueName cannot resolve is skipped. It
                                  ' then gets no Field here and no grouping later, because the
                                  ' grouping loops only see names that were added to the lists.
                                  lLevel = lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(lColLevels(lFieldIndex2))

                                  ' Only a resolved level produces a Field and an entry in both
                                  ' lists.
                                  If lLevel Is Nothing = False Then
                                    ' One Field per level, in the order ExtractColumnLevels
                                    ' returned the levels. The column grouping loop later writes
                                    ' groupings in this same order.
                                    .WriteStartElement("Field")

                                    lMember = ""
                                    ' The hierarchy name is inserted only when the hierarchy
                                    ' differs from its dimension. For example, dimension Time,
                                    ' hierarchy Fiscal and level Month give Time_Fiscal_Month
                                    ' before GetValidName. If the hierarchy's unique name equals
                                    ' the dimension's, the same level gives Time_Month.
                                    If lLevel.Heirarchy.UniqueName <> lLevel.Dimension.UniqueName Then
                                      lMember = GetValidName(lLevel.Dimension.Name & "_" & lLevel.Heirarchy.Name & "_" & lLevel.Caption)
                                    Else
                                      lMember = GetValidName(lLevel.Dimension.Name & "_" & lLevel.Caption)
                                    End If
                                    ' The derived name is both the Field name and the name used
                                    ' later in Fields!name.Value. Two levels that give the same
                                    ' name after GetValidName produce two Fields with the same
                                    ' name.
                                    .WriteAttributeString("Name", lMember)
                                    ' The field binds to the column named by the level unique name
                                    ' plus ".[MEMBER_CAPTION]". For a level [Time].[Month] that is
                                    ' [Time].[Month].[MEMBER_CAPTION].
                                    .WriteElementString("DataField", lLevel.UniqueName & ".[MEMBER_CAPTION]")
                                    ' Closes this Field.
                                    .WriteEndElement()

                                    ' lColFieldsParent and lColFieldsSource are filled in step, so
                                    ' index i holds the field name in one and the level unique
                                    ' name in the other. The grouping loops later read both lists
                                    ' with the same index, so entries must be added in pairs.
                                    lColFieldsParent.Add(lMember)
                                    lColFieldsSource.Add(lColLevels(lFieldIndex2))

                                  End If
                                Next
                              End If
                            Next
                          End If

                          ' Row fields repeat the column steps with ExtractRowLevels and fill
                          ' lRowFieldsParent and lRowFieldsSource in pairs. Column Fields are
                          ' always written before row Fields.
                          If lRowFields.Count > 0 Then
                            For lFieldIndex1 = 0 To lRowFields.Count - 1

                              lRowLevels = New GarroTix.Strings.CPStrings

                              ' Called with the same two flags as ExtractColumnLevels, and called
                              ' with the same flags again in the report item pass.
                              lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.ExtractRowLevels(lRowFields(lFieldIndex1), lRowLevels, False, True)
                              If lRowLevels.Count > 0 Then
                                For lFieldIndex2 = 0 To lRowLevels.Count - 1
                                  Dim lLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                                  lLevel = lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(lRowLevels(lFieldIndex2))

                                  If lLevel Is Nothing = False Then
                                    .WriteStartElement("Field")

                                    lMember = ""
                                    If lLevel.Heirarchy.UniqueName <> lLevel.Dimension.UniqueName Then
                                      lMember = GetValidName(lLevel.Dimension.Name & "_" & lLevel.Heirarchy.Name & "_" & lLevel.Caption)
                                    Else
                                      lMember = GetValidName(lLevel.Dimension.Name & "_" & lLevel.Caption)
                                    End If
                                    .WriteAttributeString("Name", lMember)
                                    ' Row level fields bind to the member caption column in the
                                    ' same way as column level fields.
                                    .WriteElementString("DataField", lLevel.UniqueName & ".[MEMBER_CAPTION]")
                                    .WriteEndElement()

                                    ' Kept in step with lRowFieldsSource, as with the column
                                    ' lists.
                                    lRowFieldsParent.Add(lMember)
                                    lRowFieldsSource.Add(lRowLevels(lFieldIndex2))

                                  End If
                                Next
                              End If
                            Next
                          End If

                          ' Measures become Fields only when the result has at least one. A panel
                          ' without measures gets a data set with dimension fields only.
                          If lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Count > 0 Then
                            ' Declared inside this If, so it is scoped to this branch only.
                            Dim lMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                            For Each lMeasure In lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures
                              ' One Field per measure, in QueryMeasures order, after all dimension
                              ' level fields.
                              .WriteStartElement("Field")
                              ' The measure field is named from GetValidName(MeasureCaption) but
                              ' bound to MeasureName. Matrix cells and the chart refer to measures
                              ' by the caption-based name, so both places must use the same
                              ' naming.
                              .WriteAttributeString("Name", GetValidName(lMeasure.MeasureCaption))
                              ' The rd:TypeName of System.Object leaves the value's type unfixed,
                              ' so the numeric and text measures handled below both fit.
                              .WriteElementString("rd:TypeName", "System.Object")
                              ' The DataField is the measure's name, while the Field name comes
                              ' from its caption. The two differ whenever the caption and the name
                              ' differ.
                              .WriteElementString("DataField", lMeasure.MeasureName)
                              .WriteEndElement()
                            Next
                          End If
                          ' Closes Fields. The next call closes DataSet.
                          .WriteEndElement()

                          .WriteEndElement()
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            Next
          End If
        Next

        ' Closes DataSets. Body follows as a sibling inside Report.
        .WriteEndElement()

        ' The third pass writes every report item into this single Body.
        .WriteStartElement("Body")

        ' The body height is fixed at 6 cm whatever the number of panels. Items are positioned
        ' through PageBreakAtStart with Top 0, not through increasing Top values.
        .WriteElementString("Height", "6cm")

        ' All matrices and charts are written as siblings under this one ReportItems.
        .WriteStartElement("ReportItems")

        ' The three cell styles are read again for each panel from that panel's own grid, so
        ' panels with different grid styling export differently.
        Dim lDataStyle As C1.Win.C1FlexGrid.CellStyle
        Dim lHeaderStyle As C1.Win.C1FlexGrid.CellStyle
        Dim lRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle

        ' These working variables hold style text. Each one is reset to its default just before it
        ' is reused, so a value from one cell or panel does not carry into the next.
        Dim lBorderStyle As String = "Solid"
        Dim lBackgroundGradient As String = "None"
        ' lTextAlign carries the legend's vertical alignment, and lHTextAlign carries its
        ' horizontal alignment.
        Dim lTextAlign As String = "Middle"
        Dim lHTextAlign As String = "Left"
        ' lFontWeight is set in turn for the chart title, the legend, the plot area and each axis
        ' style.
        Dim lFontWeight As String = "Normal"

        ' lStyleString holds the border style of the legend and the plot area. It is kept separate
        ' from lBorderStyle, which is used for matrix cells.
        Dim lStyleString As String = "Solid"

        ' Third numbering pass, again starting from 0, so the MG, SetG and other derived names
        ' match the earlier passes.
        lI = 0
        For Each lSmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups
          lI = lI + 1
          If lSmartPanelGroup.SmartPanels.Count > 0 Then
            For Each lSmartPanel In lSmartPanelGroup.SmartPanels
              If lSmartPanel.Controls.Count > 0 Then
                If lSmartPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                  lQueryDashBoardSource = CType(lSmartPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                  If lQueryDashBoardSource.CubePlayerResultsTableSource Is Nothing = False Then
                    If lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult Is Nothing = False Then
                      If lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing = False Then
                        If lQueryDashBoardSource.QueryDashBoardPanel Is Nothing = False Then

                          ' A missing style is added to the grid's own style collection with
                          ' default values. The export therefore leaves the added style on the
                          ' live grid.
                          If lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Styles("TableRowHeaderStyle") Is Nothing = False Then
                            ' The style named TableRowHeaderStyle is used below for column
                            ' headers, for measure caption columns and for the corner border
                            ' color.
                            lRowHeaderStyle = lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Styles("TableRowHeaderStyle")
                          Else
                            ' Styles.Add creates the named style on the grid. The properties set
                            ' next are its values only when the grid had no style of that name.
                            lRowHeaderStyle = lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("TableRowHeaderStyle")
                            ' The new style takes the grid's font face and size, set to Regular.
                            lRowHeaderStyle.Font = New Font(lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                            lRowHeaderStyle.BackColor = SystemColors.ControlLight
                            lRowHeaderStyle.ForeColor = SystemColors.ControlText
                            lRowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            lRowHeaderStyle.Border.Color = SystemColors.Control
                          End If

                          ' TableColumnHeaderStyle is used below for row headers, for static
                          ' measure rows and for the corner border style and width.
                          If lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Styles("TableColumnHeaderStyle") Is Nothing = False Then
                            lHeaderStyle = lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Styles("TableColumnHeaderStyle")
                          Else
                            lHeaderStyle = lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("TableColumnHeaderStyle")
                            lHeaderStyle.Font = New Font(lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                            lHeaderStyle.BackColor = SystemColors.ControlLight
                            lHeaderStyle.ForeColor = SystemColors.ControlText
                            ' A newly created column header style is left-centred, while the row
                            ' header style created above is centred.
                            lHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                            lHeaderStyle.Border.Color = SystemColors.Control
                          End If

                          ' DataStyle drives the font, border and colors of every data cell.
                          If lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Styles("DataStyle") Is Nothing = False Then
                            lDataStyle = lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Styles("DataStyle")
                          Else
                            lDataStyle = lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Styles.Add("DataStyle")
                            lDataStyle.Font = New Font(lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Font, FontStyle.Regular)
                            ' A newly created data style has a white background and right-centred
                            ' text.
                            lDataStyle.BackColor = Color.White
                            lDataStyle.ForeColor = SystemColors.ControlText
                            lDataStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                            lDataStyle.Border.Color = SystemColors.Control
                          End If

                          ' These variables are scoped to this panel's block and are separate from
                          ' those of the data set pass.
                          Dim lFieldIndex1 As Integer
                          Dim lFieldIndex2 As Integer

                          Dim lColLevels As GarroTix.Strings.CPStrings
                          Dim lRowLevels As GarroTix.Strings.CPStrings

                          Dim lMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

                          ' The level lists are rebuilt with the same steps as in the data set
                          ' pass, but nothing is written this time. Group expressions below use
                          ' "=Fields!name.Value", so the names built here must match the Field
                          ' names written earlier, character for character.
                          lColFields.Clear()
                          lRowFields.Clear()

                          lColFieldsParent.Clear()
                          lColFieldsSource.Clear()

                          lRowFieldsParent.Clear()
                          lRowFieldsSource.Clear()

                          lMdx = ""
                          ' Called again for the field lists it fills; the returned MDX is not
                          ' written in this pass.
                          lMdx = lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.GetReportServiceMdx(lColFields, lRowFields)

                          ' The same column expansion as in the data set pass, this time without
                          ' writing any Fields.
                          If lColFields.Count > 0 Then
                            For lFieldIndex1 = 0 To lColFields.Count - 1

                              lColLevels = New GarroTix.Strings.CPStrings

                              lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.ExtractColumnLevels(lColFields(lFieldIndex1), lColLevels, False, True)

                              If lColLevels.Count > 0 Then
                                For lFieldIndex2 = 0 To lColLevels.Count - 1
                                  Dim lLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

                                  lLevel = lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(lColLevels(lFieldIndex2))

                                  ' This test runs on the same names as in the data set pass, so
                                  ' the lists match the Fields that were written there.
                                  If lLevel Is Nothing = False Then
                                    lMember = ""
                                    If lLevel.Heirarchy.UniqueName <> lLevel.Dimension.UniqueName Then
                                      lMember = GetValidName(lLevel.Dimension.Name & "_" & lLevel.Heirarchy.Name & "_" & lLevel.Caption)
                                    Else
                                      lMember = GetValidName(lLevel.Dimension.Name & "_" & lLevel.Caption)
                                    End If

                                    ' The same pairing as in the data set pass.
                                    lColFieldsParent.Add(lMember)
                                    lColFieldsSource.Add(lColLevels(lFieldIndex2))

                                  End If
                                Next
                              End If
                            Next
                          End If

                          ' Row expansion, repeating the data set pass.
                          If lRowFields.Count > 0 Then
                            For lFieldIndex1 = 0 To lRowFields.Count - 1

                              lRowLevels = New GarroTix.Strings.CPStrings

                              lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.ExtractRowLevels(lRowFields(lFieldIndex1), lRowLevels, False, True)
                              If lRowLevels.Count > 0 Then
                                For lFieldIndex2 = 0 To lRowLevels.Count - 1
                                  Dim lLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                                  lLevel = lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(lRowLevels(lFieldIndex2))

                                  If lLevel Is Nothing = False Then
                                    lMember = ""
                                    If lLevel.Heirarchy.UniqueName <> lLevel.Dimension.UniqueName Then
                                      lMember = GetValidName(lLevel.Dimension.Name & "_" & lLevel.Heirarchy.Name & "_" & lLevel.Caption)
                                    Else
                                      lMember = GetValidName(lLevel.Dimension.Name & "_" & lLevel.Caption)
                                    End If

                                    lRowFieldsParent.Add(lMember)
                                    lRowFieldsSource.Add(lRowLevels(lFieldIndex2))
                                  End If
                                Next
                              End If
                            Next
                          End If

                          'FILL LEVEL COLLECTION

                          .WriteStartElement("Matrix")
                          ' The matrix name uses the prefix "MG", the same group index, and the
                          ' same panel name as the data set it reads.
                          .WriteAttributeString("Name", "MG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName))

                          ' ----------- element style added
                          .WriteStartElement("Style")
                          .WriteStartElement("BorderColor")
                          .WriteElementString("Default", "LightGrey")
                          .WriteEndElement()
                          .WriteStartElement("BorderStyle")
                          .WriteElementString("Default", "Solid")
                          .WriteEndElement()
                          .WriteEndElement()
                          ' ----------- element style added

                          .WriteElementString("Left", "0cm")
                          ' Each matrix starts on a new page, so Top stays at 0 cm for every
                          ' panel.
                          .WriteElementString("PageBreakAtStart", "true")
                          .WriteElementString("Top", "0cm")
                          ' 19 cm is the 21 cm page width less the two 1 cm side margins.
                          .WriteElementString("Width", "19cm")
                          ' A fixed 3 cm height is written for the matrix, however many rows the
                          ' data produces.
                          .WriteElementString("Height", "3cm")
                          ' Points to this panel's data set. The string is the same as the DataSet
                          ' Name from the second pass.
                          .WriteElementString("DataSetName", "SetG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName))

                          ' The Corner holds one textbox, which sits in the top-left cell of the
                          ' matrix.
                          .WriteStartElement("Corner")
                          .WriteStartElement("ReportItems")

                          .WriteStartElement("Textbox")
                          ' Named from the CornerCaptionG prefix, the group index and the panel
                          ' name, so it is unique for each panel.
                          .WriteAttributeString("Name", "CornerCaptionG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName))
                          .WriteElementString("CanGrow", "true")
                          ' The corner cell is left empty; it is written only to carry the header
                          ' styling.
                          .WriteElementString("Value", "")


                          ' ----------- element style changed
                          .WriteStartElement("Style")

                          ' The corner's font family comes from the grid control's font, not from
                          ' a named cell style.
                          .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Font.FontFamily.Name)
                          .WriteElementString("FontSize", lFontHeight)
                          .WriteStartElement("BorderColor")
                          ' The corner border color comes from the row header style, while the
                          ' border style and width below come from the column header style.
                          .WriteElementString("Default", GetHTMLColor(lRowHeaderStyle.Border.Color))
                          .WriteEndElement()
                          .WriteStartElement("BorderStyle")

                          ' Reset before the mapping, so a value left over from an earlier cell
                          ' does not carry over.
                          lBorderStyle = "Solid"
                          ' Flat, and any border style not listed here, keep "Solid".
                          If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat Then
                          Else
                            ' Each If tests a different value of the same property, so at most one
                            ' of them matches. Any value not listed leaves Solid.
                            If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double Then lBorderStyle = "Double"
                            If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset Then lBorderStyle = "Inset"
                            If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted Then lBorderStyle = "Dotted"
                            If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove Then lBorderStyle = "Groove"
                            If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None Then lBorderStyle = "None"
                          End If

                          ' Both writes the Default side. Horizontal writes Top and Bottom. Any
                          ' other direction writes Left and Right.
                          If lHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both Then
                            .WriteElementString("Default", lBorderStyle)
                          ElseIf lHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal Then
                            .WriteElementString("Top", lBorderStyle)
                            .WriteElementString("Bottom", lBorderStyle)
                          Else
                            .WriteElementString("Left", lBorderStyle)
                            .WriteElementString("Right", lBorderStyle)
                          End If

                          .WriteEndElement()

                          ' Border width in points, taken from the column header style.
                          .WriteStartElement("BorderWidth")
                          ' The grid border width is taken as points, so a width of 2 becomes
                          ' "2pt".
                          .WriteElementString("Default", CStr(lHeaderStyle.Border.Width) + "pt")
                          .WriteEndElement()

                          ' The corner background uses the row header color helper, so the corner
                          ' matches the row header cells.
                          .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(lQueryDashBoardSource.CubePlayerResultsTableSource))

                          ' Closes the corner's Style. The following calls close Textbox,
                          ' ReportItems and Corner.
                          .WriteEndElement()
                          ' ----------- element style changed

                          .WriteEndElement()

                          ' Closes ReportItems. The next call closes Corner.
                          .WriteEndElement()
                          .WriteEndElement()

                          ' MatrixColumns lists the widths of the data columns only. Row header
                          ' widths come from the RowGrouping Width values.
                          .WriteStartElement("MatrixColumns")

                          ' The number of MatrixColumn entries follows the same rule as the cells
                          ' per row below: one per measure when measures lie on columns, and a
                          ' single one when they lie on rows. Changing one side without the other
                          ' breaks the matrix layout.
                          If lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.MeasuresAxisPosition = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MeasuresAxisPositions.Columns Then
                            ' For example, three measures on columns give three MatrixColumn
                            ' entries of 3 cm each.
                            For Each lMeasure In lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures
                              .WriteStartElement("MatrixColumn")
                              .WriteElementString("Width", "3cm")
                              .WriteEndElement()
                            Next
                          Else
                            ' With measures on rows there is a single data column, 3 cm wide.
                            .WriteStartElement("MatrixColumn")
                            .WriteElementString("Width", "3cm")
                            .WriteEndElement()
                          End If

                          .WriteEndElement()

                          ' MatrixRows holds the data rows. Header row heights come from the
                          ' ColumnGrouping Height values.
                          .WriteStartElement("MatrixRows")

                          ' With measures on columns, one MatrixRow holds one cell per measure.
                          ' With measures on rows, one MatrixRow is written per measure, each
                          ' holding a single cell. For any other axis position no MatrixRow is
                          ' written at all.
                          Select Case lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.MeasuresAxisPosition

                            ' Measures on columns: a single MatrixRow whose cells are the measures
                            ' side by side.
                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MeasuresAxisPositions.Columns
                              .WriteStartElement("MatrixRow")

                              If lRowFieldsParent.Count > 0 Then
                                ' The row is as tall as the larger of the data font and the header
                                ' font, but only when there are row headers. For example, a data
                                ' font of 13 px against a header font of 16 px gives the header
                                ' height. Equal heights, or a larger data font, use the data font.
                                If lDataStyle.Font.Height = lHeaderStyle.Font.Height Then
                                  ' Equal font heights give the data font's height. GetFontHeight
                                  ' turns the font into the text written as Height.
                                  .WriteElementString("Height", GetFontHeight(lDataStyle.Font))
                                ElseIf lDataStyle.Font.Height > lHeaderStyle.Font.Height Then
                                  .WriteElementString("Height", GetFontHeight(lDataStyle.Font))
                                Else
                                  .WriteElementString("Height", GetFontHeight(lHeaderStyle.Font))
                                End If
                              Else
                                ' With no row fields, the row height follows the data font only.
                                .WriteElementString("Height", GetFontHeight(lDataStyle.Font))
                              End If

                              ' Opened once for the row. Each measure adds one cell.
                              .WriteStartElement("MatrixCells")

                              ' Cells follow QueryMeasures order. This is the same order as the
                              ' MatrixColumn entries and the static caption columns, so cell n
                              ' sits under caption n.
                              For Each lMeasure In lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures

                                .WriteStartElement("MatrixCell")

                                .WriteStartElement("ReportItems")

                                .WriteStartElement("Textbox")
                                ' For a measure whose valid caption name is Amount, group 1 and a
                                ' panel valid name P, the textbox is Amount_CellG1P. The empty
                                ' strings joined around the name change nothing.
                                .WriteAttributeString("Name", "" & GetValidName(lMeasure.MeasureCaption) & "_CellG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")

                                If lMeasure.IsNumeric Then
                                  ' Numeric measures are added up with SUM over the cell's scope.
                                  ' Other measures take First, the first value in that scope,
                                  ' because text cannot be summed.
                                  .WriteElementString("Value", "=SUM(Fields!" & GetValidName(lMeasure.MeasureCaption) & ".Value)")
                                Else
                                  .WriteElementString("Value", "=First(Fields!" & GetValidName(lMeasure.MeasureCaption) & ".Value)")
                                End If

                                .WriteStartElement("Style")

                                ' The font family comes from the data style, not from the grid
                                ' control font used for the corner.
                                .WriteElementString("FontFamily", lDataStyle.Font.FontFamily.Name)
                                ' Each data cell uses the data style's own font size, not the size
                                ' taken from the grid's font above.
                                .WriteElementString("FontSize", GetFontSize(lDataStyle.Font))
                                .WriteStartElement("BorderColor")
                                ' Border color from the data style's border.
                                .WriteElementString("Default", GetHTMLColor(lDataStyle.Border.Color))
                                .WriteEndElement()

                                ' The background is always written, even when the data style's
                                ' back color is white.
                                .WriteElementString("BackgroundColor", GetHTMLColor(lDataStyle.BackColor))

                                ' The color is written only when the style has a fore color set,
                                ' so the report default is used otherwise.
                                If IsEmptyColor(lDataStyle.ForeColor) = False Then
                                  .WriteElementString("Color", GetHTMLColor(lDataStyle.ForeColor))
                                End If

                                ' The border mapping below repeats the one used for the corner,
                                ' but reads the data style.
                                .WriteStartElement("BorderStyle")

                                lBorderStyle = "Solid"
                                If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat Then
                                Else
                                  If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double Then lBorderStyle = "Double"
                                  If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset Then lBorderStyle = "Inset"
                                  If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted Then lBorderStyle = "Dotted"
                                  If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove Then lBorderStyle = "Groove"
                                  If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None Then lBorderStyle = "None"
                                End If

                                ' Both writes one Default entry, and Horizontal writes Top and
                                ' Bottom. Any other direction writes Left and Right, so a border
                                ' that is not Both never sets all four sides.
                                If lDataStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both Then
                                  .WriteElementString("Default", lBorderStyle)
                                Else
                                  If lDataStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal Then
                                    .WriteElementString("Top", lBorderStyle)
                                    .WriteElementString("Bottom", lBorderStyle)
                                  Else
                                    .WriteElementString("Left", lBorderStyle)
                                    .WriteElementString("Right", lBorderStyle)
                                  End If
                                End If

                                .WriteEndElement()

                                .WriteStartElement("BorderWidth")
                                ' A border width of 1 becomes 1pt.
                                .WriteElementString("Default", CStr(lDataStyle.Border.Width) + "pt")
                                .WriteEndElement()

                                If lMeasure.IsNumeric Then
                                  ' Numeric measures get the "n" number format. Other measures get
                                  ' no format and are aligned right to match numeric cells.
                                  .WriteElementString("Format", "n")
                                Else
                                  .WriteElementString("TextAlign", "Right")
                                End If

                                ' Closes Style. CanGrow is written after Style, inside the same
                                ' Textbox.
                                .WriteEndElement()

                                ' CanGrow is false, so a long value is clipped instead of making
                                ' the row taller.
                                .WriteElementString("CanGrow", "false")

                                ' These three calls close Textbox, ReportItems and MatrixCell for
                                ' this measure.
                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                              Next

                              ' Closes MatrixCells, then the single MatrixRow.
                              .WriteEndElement()

                              .WriteEndElement()
                            ' Measures on rows: each measure gets its own MatrixRow with one cell,
                            ' matching the single MatrixColumn written for this case.
                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MeasuresAxisPositions.Rows

                              ' Rows follow QueryMeasures order, the same order as the static
                              ' caption rows written later in RowGroupings.
                              For Each lMeasure In lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures

                                .WriteStartElement("MatrixRow")

                                ' Each measure row uses the same height rule as in the columns
                                ' case.
                                If lRowFieldsParent.Count > 0 Then
                                  If lDataStyle.Font.Height = lHeaderStyle.Font.Height Then
                                    .WriteElementString("Height", GetFontHeight(lDataStyle.Font))
                                  ElseIf lDataStyle.Font.Height > lHeaderStyle.Font.Height Then
                                    .WriteElementString("Height", GetFontHeight(lDataStyle.Font))
                                  Else
                                    .WriteElementString("Height", GetFontHeight(lHeaderStyle.Font))
                                  End If
                                Else
                                  .WriteElementString("Height", GetFontHeight(lDataStyle.Font))
                                End If

                                ' One MatrixCells element holding a single MatrixCell for each
                                ' row.
                                .WriteStartElement("MatrixCells")

                                .WriteStartElement("MatrixCell")

                                .WriteStartElement("ReportItems")

                                .WriteStartElement("Textbox")
                                ' The same naming as in the columns case. Only one of the two
                                ' cases runs for a panel, so the names do not clash.
                                .WriteAttributeString("Name", "" & GetValidName(lMeasure.MeasureCaption) & "_CellG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")

                                ' The same SUM or First choice as in the columns case.
                                If lMeasure.IsNumeric Then
                                  .WriteElementString("Value", "=SUM(Fields!" & GetValidName(lMeasure.MeasureCaption) & ".Value)")
                                Else
                                  .WriteElementString("Value", "=First(Fields!" & GetValidName(lMeasure.MeasureCaption) & ".Value)")
                                End If

                                .WriteStartElement("Style")

                                .WriteElementString("FontFamily", lDataStyle.Font.FontFamily.Name)
                                .WriteElementString("FontSize", GetFontSize(lDataStyle.Font))
                                .WriteStartElement("BorderColor")
                                .WriteElementString("Default", GetHTMLColor(lDataStyle.Border.Color))
                                .WriteEndElement()

                                .WriteElementString("BackgroundColor", GetHTMLColor(lDataStyle.BackColor))

                                If IsEmptyColor(lDataStyle.ForeColor) = False Then
                                  .WriteElementString("Color", GetHTMLColor(lDataStyle.ForeColor))
                                End If

                                .WriteStartElement("BorderStyle")

                                lBorderStyle = "Solid"
                                If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat Then
                                Else
                                  If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double Then lBorderStyle = "Double"
                                  If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset Then lBorderStyle = "Inset"
                                  If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted Then lBorderStyle = "Dotted"
                                  If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove Then lBorderStyle = "Groove"
                                  If lDataStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None Then lBorderStyle = "None"
                                End If

                                If lDataStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both Then
                                  .WriteElementString("Default", lBorderStyle)
                                Else
                                  If lDataStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal Then
                                    .WriteElementString("Top", lBorderStyle)
                                    .WriteElementString("Bottom", lBorderStyle)
                                  Else
                                    .WriteElementString("Left", lBorderStyle)
                                    .WriteElementString("Right", lBorderStyle)
                                  End If
                                End If

                                .WriteEndElement()

                                .WriteStartElement("BorderWidth")
                                .WriteElementString("Default", CStr(lDataStyle.Border.Width) + "pt")
                                .WriteEndElement()

                                If lMeasure.IsNumeric Then
                                  .WriteElementString("Format", "n")
                                Else
                                  .WriteElementString("TextAlign", "Right")
                                End If

                                .WriteEndElement()

                                .WriteElementString("CanGrow", "false")

                                ' Closes Textbox. ReportItems, MatrixCell, MatrixCells and this
                                ' measure's MatrixRow are then closed in turn.
                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                                .WriteEndElement()

                              Next

                          End Select

                          ' Closes MatrixRows. For an axis position other than Columns or Rows it
                          ' is left empty.
                          .WriteEndElement()

                          ' Column groupings: one per resolved column level, in the order of
                          ' lColFieldsParent, followed by the static measure captions when
                          ' measures lie on columns.
                          .WriteStartElement("ColumnGroupings")

                          ' With no column levels, only the static measure grouping is written,
                          ' and only if measures lie on columns.
                          If lColFieldsParent.Count > 0 Then
                            For lFieldIndex1 = 0 To lColFieldsParent.Count - 1
                              Dim lLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                              ' The level is looked up again from its unique name, because only
                              ' names were kept from the level loops.
                              lLevel = lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(lColFieldsSource(lFieldIndex1))

                              ' The entries in the Source lists were already resolved once, so
                              ' this check repeats the earlier filter.
                              If lLevel Is Nothing = False Then
                                ' For a level of type All, the header shows a fixed caption
                                ' instead of a field value. That caption is the hierarchy's member
                                ' caption when a member is set, and the level caption otherwise.
                                ' The grouping still uses the field, so the All row or column
                                ' keeps a group of its own.
                                If lLevel.LevelType = Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum.All Then

                                  ' All-level branch of a column grouping.
                                  .WriteStartElement("ColumnGrouping")

                                  ' Column headers are as tall as the row header style's font.
                                  .WriteElementString("Height", GetFontHeight(lRowHeaderStyle.Font))


                                  ' DynamicColumns holds the header textbox first and then the
                                  ' Grouping.
                                  .WriteStartElement("DynamicColumns")

                                  .WriteStartElement("ReportItems")

                                  .WriteStartElement("Textbox")
                                  ' For a field name Time_Year, group 1 and a panel valid name P,
                                  ' the header textbox is Time_Year_FieldG1P.
                                  .WriteAttributeString("Name", "" & lColFieldsParent(lFieldIndex1) & "_FieldG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")
                                  If lLevel.Heirarchy.Member Is Nothing = False Then
                                    ' The Member is cast to BaseMember to read MemberCaption. If
                                    ' it holds another type, CType throws, and the outer Catch
                                    ' shows the error.
                                    .WriteElementString("Value", CType(lLevel.Heirarchy.Member, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).MemberCaption)
                                  Else
                                    ' With no member set, the level caption is shown as fixed
                                    ' text.
                                    .WriteElementString("Value", lLevel.Caption)
                                  End If

                                  ' CanGrow false keeps long header text from making the header
                                  ' row taller.
                                  .WriteElementString("CanGrow", "false")

                                  .WriteStartElement("Style")

                                  ' Column headers take their font from TableRowHeaderStyle.
                                  .WriteElementString("FontFamily", lRowHeaderStyle.Font.FontFamily.Name)
                                  .WriteElementString("FontSize", GetFontSize(lRowHeaderStyle.Font))
                                  ' Column headers are always centred and always have a solid
                                  ' border, whatever the grid's border style is.
                                  .WriteElementString("TextAlign", "Center")

                                  .WriteStartElement("BorderColor")
                                  ' Border color from the row header style. The border style is
                                  ' fixed below.
                                  .WriteElementString("Default", GetHTMLColor(lRowHeaderStyle.Border.Color))
                                  .WriteEndElement()

                                  .WriteStartElement("BorderStyle")
                                  .WriteElementString("Default", "Solid")
                                  .WriteEndElement()

                                  ' Column headers use the row header background helper, as the
                                  ' corner does.
                                  .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(lQueryDashBoardSource.CubePlayerResultsTableSource))

                                  ' The text color is written only when the row header style has a
                                  ' fore color.
                                  If IsEmptyColor(lRowHeaderStyle.ForeColor) = False Then
                                    .WriteElementString("Color", GetHTMLColor(lRowHeaderStyle.ForeColor))
                                  End If

                                  ' Closes Style, then Textbox and ReportItems, before Grouping
                                  ' opens inside DynamicColumns.
                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteStartElement("Grouping")
                                  ' Grouping names use the _GroupG suffix, so they differ from the
                                  ' _FieldG textbox names built from the same field name.
                                  .WriteAttributeString("Name", "" & lColFieldsParent(lFieldIndex1) & "_GroupG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")

                                  .WriteStartElement("GroupExpressions")

                                  ' The grouping expression reads the same field shown in the
                                  ' header, so each distinct member caption forms its own column
                                  ' group.
                                  .WriteElementString("GroupExpression", "=Fields!" & lColFieldsParent(lFieldIndex1) & ".Value")

                                  .WriteEndElement()

                                  ' Closes Grouping. The next two calls close DynamicColumns and
                                  ' ColumnGrouping.
                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteEndElement()

                                Else

                                  ' Non-All branch: the header shows the field's value for each
                                  ' group instead of fixed text.
                                  .WriteStartElement("ColumnGrouping")

                                  .WriteElementString("Height", GetFontHeight(lRowHeaderStyle.Font))


                                  .WriteStartElement("DynamicColumns")

                                  .WriteStartElement("ReportItems")

                                  .WriteStartElement("Textbox")
                                  .WriteAttributeString("Name", "" & lColFieldsParent(lFieldIndex1) & "_FieldG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")
                                  ' The header value and the grouping expression read the same
                                  ' field, so each header shows the caption its group was formed
                                  ' from.
                                  .WriteElementString("Value", "=Fields!" & lColFieldsParent(lFieldIndex1) & ".Value")

                                  .WriteElementString("CanGrow", "false")

                                  .WriteStartElement("Style")

                                  .WriteElementString("FontFamily", lRowHeaderStyle.Font.FontFamily.Name)
                                  .WriteElementString("FontSize", GetFontSize(lRowHeaderStyle.Font))
                                  ' Unlike the All branch, the border style here follows the row
                                  ' header style's mapping instead of being fixed to Solid.
                                  .WriteElementString("TextAlign", "Center")

                                  .WriteStartElement("BorderColor")
                                  .WriteElementString("Default", GetHTMLColor(lRowHeaderStyle.Border.Color))
                                  .WriteEndElement()

                                  .WriteStartElement("BorderStyle")

                                  ' The same mapping as for the corner, applied to the row header
                                  ' style.
                                  lBorderStyle = "Solid"
                                  If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat Then
                                  Else
                                    If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double Then lBorderStyle = "Double"
                                    If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset Then lBorderStyle = "Inset"
                                    If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted Then lBorderStyle = "Dotted"
                                    If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove Then lBorderStyle = "Groove"
                                    If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None Then lBorderStyle = "None"
                                  End If

                                  If lRowHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both Then
                                    .WriteElementString("Default", lBorderStyle)
                                  Else
                                    If lRowHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal Then
                                      .WriteElementString("Top", lBorderStyle)
                                      .WriteElementString("Bottom", lBorderStyle)
                                    Else
                                      .WriteElementString("Left", lBorderStyle)
                                      .WriteElementString("Right", lBorderStyle)
                                    End If
                                  End If

                                  .WriteEndElement()

                                  .WriteStartElement("BorderWidth")
                                  ' Border width in points, taken from the row header style.
                                  .WriteElementString("Default", CStr(lRowHeaderStyle.Border.Width) + "pt")
                                  .WriteEndElement()

                                  ' The same background helper as in the All branch.
                                  .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(lQueryDashBoardSource.CubePlayerResultsTableSource))

                                  If IsEmptyColor(lRowHeaderStyle.ForeColor) = False Then
                                    .WriteElementString("Color", GetHTMLColor(lRowHeaderStyle.ForeColor))
                                  End If

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteStartElement("Grouping")
                                  .WriteAttributeString("Name", "" & lColFieldsParent(lFieldIndex1) & "_GroupG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")

                                  .WriteStartElement("GroupExpressions")
                                  .WriteElementString("GroupExpression", "=Fields!" & lColFieldsParent(lFieldIndex1) & ".Value")
                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  ' Closes the ColumnGrouping for this level.
                                  .WriteEndElement()

                                End If
                              End If

                            Next
                          End If

                          ' Measure captions become a static column grouping written after the
                          ' dynamic ones. In a Matrix the first grouping is the outermost, so this
                          ' puts the measure captions innermost, directly above the data cells.
                          If lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.MeasuresAxisPosition = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MeasuresAxisPositions.Columns Then

                            ' Static column grouping for the measure captions: one header row, as
                            ' tall as the row header font.
                            .WriteStartElement("ColumnGrouping")

                            .WriteElementString("Height", GetFontHeight(lRowHeaderStyle.Font))


                            ' One StaticColumn per measure. This count must equal both the
                            ' MatrixColumn count and the number of cells per row written above.
                            .WriteStartElement("StaticColumns")

                            For Each lMeasure In lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures

                              .WriteStartElement("StaticColumn")

                              .WriteStartElement("ReportItems")

                              .WriteStartElement("Textbox")
                              ' Uses the _CaptionG suffix, so it does not clash with the _CellG
                              ' data cell of the same measure.
                              .WriteAttributeString("Name", "" & GetValidName(lMeasure.MeasureCaption) & "_CaptionG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")
                              ' The raw caption is shown as written. GetValidName is applied only
                              ' to the textbox name.
                              .WriteElementString("Value", lMeasure.MeasureCaption)

                              .WriteStartElement("Style")

                              .WriteElementString("FontFamily", lRowHeaderStyle.Font.FontFamily.Name)
                              .WriteElementString("FontSize", GetFontSize(lRowHeaderStyle.Font))
                              ' Centred, like the dynamic column headers.
                              .WriteElementString("TextAlign", "Center")

                              .WriteStartElement("BorderColor")
                              .WriteElementString("Default", GetHTMLColor(lRowHeaderStyle.Border.Color))
                              .WriteEndElement()

                              .WriteStartElement("BorderStyle")

                              ' The same mapping again, applied to the row header style.
                              lBorderStyle = "Solid"
                              If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat Then
                              Else
                                If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double Then lBorderStyle = "Double"
                                If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset Then lBorderStyle = "Inset"
                                If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted Then lBorderStyle = "Dotted"
                                If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove Then lBorderStyle = "Groove"
                                If lRowHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None Then lBorderStyle = "None"
                              End If

                              If lRowHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both Then
                                .WriteElementString("Default", lBorderStyle)
                              Else
                                If lRowHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal Then
                                  .WriteElementString("Top", lBorderStyle)
                                  .WriteElementString("Bottom", lBorderStyle)
                                Else
                                  .WriteElementString("Left", lBorderStyle)
                                  .WriteElementString("Right", lBorderStyle)
                                End If
                              End If

                              .WriteEndElement()

                              .WriteStartElement("BorderWidth")
                              .WriteElementString("Default", CStr(lRowHeaderStyle.Border.Width) + "pt")
                              .WriteEndElement()

                              .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(lQueryDashBoardSource.CubePlayerResultsTableSource))

                              If IsEmptyColor(lRowHeaderStyle.ForeColor) = False Then
                                .WriteElementString("Color", GetHTMLColor(lRowHeaderStyle.ForeColor))
                              End If

                              .WriteEndElement()

                              .WriteEndElement()

                              .WriteEndElement()

                              .WriteEndElement()

                            Next

                            ' Closes StaticColumns. The next call closes the static
                            ' ColumnGrouping.
                            .WriteEndElement()

                            .WriteEndElement()

                          End If

                          ' Closes ColumnGroupings.
                          .WriteEndElement()

                          ' Row groupings: one per resolved row level, then either the static
                          ' measure rows or a placeholder. When there are row fields and measures
                          ' do not lie on rows, neither is written.
                          .WriteStartElement("RowGroupings")

                          If lRowFieldsParent.Count > 0 Then
                            For lFieldIndex1 = 0 To lRowFieldsParent.Count - 1
                              Dim lLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                              ' Looked up again from the stored unique name, as for columns.
                              lLevel = lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(lRowFieldsSource(lFieldIndex1))

                              If lLevel Is Nothing = False Then
                                If lLevel.LevelType = Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum.All Then

                                  ' All-level branch of a row grouping.
                                  .WriteStartElement("RowGrouping")

                                  ' Width of this row header column.
                                  Dim lColumnWidth As Integer

                                  ' GetColumnWidth is read as points. A result of 0 falls back to
                                  ' 3 cm.
                                  lColumnWidth = Me.GetColumnWidth(lQueryDashBoardSource.CubePlayerResultsTableSource, lLevel)
                                  If lColumnWidth = 0 Then
                                    .WriteElementString("Width", "3cm")
                                  Else
                                    ' A width of 85 becomes 85pt. Only a result of exactly 0 falls
                                    ' back to 3 cm.
                                    .WriteElementString("Width", lColumnWidth.ToString & "pt")
                                  End If

                                  ' DynamicRows holds the header textbox first and then the
                                  ' Grouping.
                                  .WriteStartElement("DynamicRows")
                                  .WriteStartElement("ReportItems")

                                  .WriteStartElement("Textbox")
                                  ' Row header textboxes use the same _FieldG naming as column
                                  ' headers.
                                  .WriteAttributeString("Name", "" & lRowFieldsParent(lFieldIndex1) & "_FieldG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")

                                  ' The same member-or-level-caption rule as the All column
                                  ' header, with the same BaseMember cast.
                                  If lLevel.Heirarchy.Member Is Nothing = False Then
                                    .WriteElementString("Value", CType(lLevel.Heirarchy.Member, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).MemberCaption)
                                  Else
                                    .WriteElementString("Value", lLevel.Caption)
                                  End If

                                  ' Row headers take their font, border and colors from
                                  ' TableColumnHeaderStyle.
                                  .WriteStartElement("Style")

                                  .WriteElementString("FontFamily", lHeaderStyle.Font.FontFamily.Name)
                                  .WriteElementString("FontSize", GetFontSize(lHeaderStyle.Font))
                                  ' Row headers are vertically centred, so they line up with data
                                  ' rows that may be taller.
                                  .WriteElementString("VerticalAlign", "Middle")

                                  .WriteStartElement("BorderColor")
                                  .WriteElementString("Default", GetHTMLColor(lHeaderStyle.Border.Color))
                                  .WriteEndElement()

                                  .WriteStartElement("BorderStyle")

                                  ' The same border mapping as elsewhere, read from the column
                                  ' header style.
                                  lBorderStyle = "Solid"
                                  If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat Then
                                  Else
                                    If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double Then lBorderStyle = "Double"
                                    If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset Then lBorderStyle = "Inset"
                                    If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted Then lBorderStyle = "Dotted"
                                    If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove Then lBorderStyle = "Groove"
                                    If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None Then lBorderStyle = "None"
                                  End If

                                  If lHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both Then
                                    .WriteElementString("Default", lBorderStyle)
                                  Else
                                    If lHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal Then
                                      .WriteElementString("Top", lBorderStyle)
                                      .WriteElementString("Bottom", lBorderStyle)
                                    Else
                                      .WriteElementString("Left", lBorderStyle)
                                      .WriteElementString("Right", lBorderStyle)
                                    End If
                                  End If

                                  .WriteEndElement()

                                  .WriteStartElement("BorderWidth")
                                  ' Border width in points, taken from the column header style.
                                  .WriteElementString("Default", CStr(lHeaderStyle.Border.Width) + "pt")
                                  .WriteEndElement()

                                  ' Row headers take their background from the column header color
                                  ' helper, while column headers take theirs from the row header
                                  ' helper. This follows the grid's own style names
                                  ' (TableColumnHeaderStyle is applied to rows here), so keep the
                                  ' two helpers paired this way.
                                  .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor(lQueryDashBoardSource.CubePlayerResultsTableSource))

                                  ' The text color is written only when the column header style
                                  ' has a fore color.
                                  If IsEmptyColor(lHeaderStyle.ForeColor) = False Then
                                    .WriteElementString("Color", GetHTMLColor(lHeaderStyle.ForeColor))
                                  End If

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  ' Grouping for this row level, named with the _GroupG suffix.
                                  .WriteStartElement("Grouping")
                                  .WriteAttributeString("Name", "" & lRowFieldsParent(lFieldIndex1) & "_GroupG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")

                                  .WriteStartElement("GroupExpressions")

                                  ' Groups rows by this level's caption field, so each distinct
                                  ' caption forms one row.
                                  .WriteElementString("GroupExpression", "=Fields!" & lRowFieldsParent(lFieldIndex1) & ".Value")

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteEndElement()

                                Else

                                  ' Non-All branch: the header shows the field value for each row
                                  ' group.
                                  .WriteStartElement("RowGrouping")

                                  Dim lColumnWidth As Integer


                                  ' The same width rule as in the All branch.
                                  lColumnWidth = Me.GetColumnWidth(lQueryDashBoardSource.CubePlayerResultsTableSource, lLevel)

                                  If lColumnWidth = 0 Then
                                    .WriteElementString("Width", "3cm")
                                  Else
                                    .WriteElementString("Width", lColumnWidth.ToString & "pt")
                                  End If

                                  .WriteStartElement("DynamicRows")
                                  .WriteStartElement("ReportItems")

                                  .WriteStartElement("Textbox")
                                  .WriteAttributeString("Name", "" & lRowFieldsParent(lFieldIndex1) & "_FieldG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")
                                  ' The header value reads the same field as the group expression
                                  ' below.
                                  .WriteElementString("Value", "=Fields!" & lRowFieldsParent(lFieldIndex1) & ".Value")

                                  .WriteStartElement("Style")

                                  .WriteElementString("FontFamily", lHeaderStyle.Font.FontFamily.Name)
                                  .WriteElementString("FontSize", GetFontSize(lHeaderStyle.Font))
                                  .WriteElementString("VerticalAlign", "Middle")

                                  .WriteStartElement("BorderColor")
                                  .WriteElementString("Default", GetHTMLColor(lHeaderStyle.Border.Color))
                                  .WriteEndElement()

                                  .WriteStartElement("BorderStyle")

                                  lBorderStyle = "Solid"
                                  If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat Then
                                  Else
                                    If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double Then lBorderStyle = "Double"
                                    If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset Then lBorderStyle = "Inset"
                                    If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted Then lBorderStyle = "Dotted"
                                    If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove Then lBorderStyle = "Groove"
                                    If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None Then lBorderStyle = "None"
                                  End If

                                  If lHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both Then
                                    .WriteElementString("Default", lBorderStyle)
                                  Else
                                    If lHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal Then
                                      .WriteElementString("Top", lBorderStyle)
                                      .WriteElementString("Bottom", lBorderStyle)
                                    Else
                                      .WriteElementString("Left", lBorderStyle)
                                      .WriteElementString("Right", lBorderStyle)
                                    End If
                                  End If

                                  .WriteEndElement()

                                  .WriteStartElement("BorderWidth")
                                  .WriteElementString("Default", CStr(lHeaderStyle.Border.Width) + "pt")
                                  .WriteEndElement()

                                  ' The same background helper as the All branch of the row
                                  ' headers.
                                  .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor(lQueryDashBoardSource.CubePlayerResultsTableSource))

                                  If IsEmptyColor(lHeaderStyle.ForeColor) = False Then
                                    .WriteElementString("Color", GetHTMLColor(lHeaderStyle.ForeColor))
                                  End If

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteStartElement("Grouping")
                                  ' The _GroupG name differs from the _FieldG textbox name built
                                  ' from the same field.
                                  .WriteAttributeString("Name", "" & lRowFieldsParent(lFieldIndex1) & "_GroupG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")

                                  .WriteStartElement("GroupExpressions")

                                  .WriteElementString("GroupExpression", "=Fields!" & lRowFieldsParent(lFieldIndex1) & ".Value")

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  .WriteEndElement()

                                  ' Closes the RowGrouping for this level.
                                  .WriteEndElement()

                                End If
                              End If
                            Next
                          End If

                          ' With measures on rows, the captions form a 6 cm static row grouping
                          ' after any dynamic row groupings.
                          If lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.MeasuresAxisPosition = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MeasuresAxisPositions.Rows Then

                            ' Static row grouping for the measure captions. Each measure becomes
                            ' one StaticRow, in the same order as the MatrixRow entries written
                            ' for this case.
                            .WriteStartElement("RowGrouping")
                            .WriteElementString("Width", "6cm")

                            .WriteStartElement("StaticRows")

                            ' One StaticRow per measure.
                            For Each lMeasure In lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.QueryMeasures

                              .WriteStartElement("StaticRow")

                              .WriteStartElement("ReportItems")

                              .WriteStartElement("Textbox")
                              ' This is the name the caption column textbox would get. Only one of
                              ' the two axis cases runs for a panel, so the names do not clash.
                              .WriteAttributeString("Name", "" & GetValidName(lMeasure.MeasureCaption) & "_CaptionG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")
                              ' The raw caption as literal text, as in the caption columns.
                              .WriteElementString("Value", lMeasure.MeasureCaption)

                              .WriteStartElement("Style")

                              ' Font and border come from the column header style, as for the
                              ' dynamic row headers.
                              .WriteElementString("FontFamily", lHeaderStyle.Font.FontFamily.Name)
                              .WriteElementString("FontSize", GetFontSize(lHeaderStyle.Font))
                              .WriteElementString("VerticalAlign", "Middle")

                              .WriteStartElement("BorderColor")
                              .WriteElementString("Default", GetHTMLColor(lHeaderStyle.Border.Color))
                              .WriteEndElement()

                              .WriteStartElement("BorderStyle")

                              lBorderStyle = "Solid"
                              If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat Then
                              Else
                                If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double Then lBorderStyle = "Double"
                                If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset Then lBorderStyle = "Inset"
                                If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted Then lBorderStyle = "Dotted"
                                If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove Then lBorderStyle = "Groove"
                                If lHeaderStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None Then lBorderStyle = "None"
                              End If

                              If lHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both Then
                                .WriteElementString("Default", lBorderStyle)
                              Else
                                If lHeaderStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal Then
                                  .WriteElementString("Top", lBorderStyle)
                                  .WriteElementString("Bottom", lBorderStyle)
                                Else
                                  .WriteElementString("Left", lBorderStyle)
                                  .WriteElementString("Right", lBorderStyle)
                                End If
                              End If

                              .WriteEndElement()

                              .WriteStartElement("BorderWidth")
                              .WriteElementString("Default", CStr(lHeaderStyle.Border.Width) + "pt")
                              .WriteEndElement()

                              ' Background from the column header helper, matching the dynamic row
                              ' headers.
                              .WriteElementString("BackgroundColor", GetHTMLColumnHeaderBackgroundColor(lQueryDashBoardSource.CubePlayerResultsTableSource))

                              If IsEmptyColor(lHeaderStyle.ForeColor) = False Then
                                .WriteElementString("Color", GetHTMLColor(lHeaderStyle.ForeColor))
                              End If

                              .WriteEndElement()

                              .WriteEndElement()

                              .WriteEndElement()

                              .WriteEndElement()

                            Next

                            ' Closes StaticRows. The next call closes the static RowGrouping.
                            .WriteEndElement()

                            .WriteEndElement()


                          Else

                            ' With measures on columns and no row fields, a 0 cm static row
                            ' holding an empty textbox is written so that RowGroupings is not left
                            ' empty.
                            If lRowFieldsParent.Count = 0 Then

                              ' This branch runs for any axis position other than Rows when there
                              ' are no row fields. A position that wrote no MatrixRow therefore
                              ' still gets the placeholder.
                              .WriteStartElement("RowGrouping")
                              ' A width of 0 cm keeps the placeholder row header from taking up
                              ' any space.
                              .WriteElementString("Width", "0cm")

                              .WriteStartElement("StaticRows")

                              .WriteStartElement("StaticRow")

                              .WriteStartElement("ReportItems")

                              .WriteStartElement("Textbox")
                              ' The placeholder textbox name uses only the group index and panel
                              ' name, which is enough because each matrix gets at most one
                              ' placeholder.
                              .WriteAttributeString("Name", "GroupG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")
                              ' An empty value, so the placeholder shows nothing.
                              .WriteElementString("Value", "")

                              .WriteStartElement("Style")

                              .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsTableSource.GridQueryControl.Font.FontFamily.Name)
                              ' Uses the size read from the form's grid at the start of the
                              ' method.
                              .WriteElementString("FontSize", lFontHeight)

                              .WriteElementString("VerticalAlign", "Middle")

                              .WriteStartElement("BorderColor")
                              ' LightGrey and Solid are fixed here, matching the matrix border.
                              .WriteElementString("Default", "LightGrey")
                              .WriteEndElement()

                              .WriteStartElement("BorderStyle")
                              .WriteElementString("Default", "Solid")
                              .WriteEndElement()

                              ' Background from the row header helper.
                              .WriteElementString("BackgroundColor", GetHTMLRowHeaderBackgroundColor(lQueryDashBoardSource.CubePlayerResultsTableSource))

                              ' Closes Style. The next five calls close Textbox, ReportItems,
                              ' StaticRow, StaticRows and RowGrouping.
                              .WriteEndElement()

                              .WriteEndElement()

                              .WriteEndElement()

                              .WriteEndElement()

                              .WriteEndElement()

                              .WriteEndElement()

                            End If

                          End If

                          ' Closes RowGroupings.
                          .WriteEndElement()


                          ' Closes the Matrix. The chart, if any, is written after it as a sibling
                          ' in the same ReportItems.
                          .WriteEndElement()

                          ' Only graph panels also get a chart. The chart reads the same data set
                          ' as the panel's matrix.
                          If lQueryDashBoardSource.QueryDashBoardPanel.QueryDashBoardPanelType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryPanelTypeEnum.CubePlayerGraph2DDashBoardPanel Then

                            ' Defaults that stay in place when no case below changes them.
                            Dim lGraphType As String = "Column"
                            Dim lSubType As String = "Plain"

                            ' The chart reuses the row and column level lists filled for the
                            ' matrix.
                            .WriteStartElement("Chart")

                            ' The C1G prefix keeps the chart name apart from the MG matrix name
                            ' built from the same group index and panel name.
                            .WriteAttributeString("Name", "C1G" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName))
                            ' The chart also starts on a new page, placed after its matrix.
                            .WriteElementString("PageBreakAtStart", "true")
                            ' Top is 0, as for the matrix. The page break decides where the chart
                            ' appears.
                            .WriteElementString("Top", "0cm")

                            ' Width and height text for the chart, filled below from the control's
                            ' size.
                            Dim lChartWidth As String = ""
                            Dim lChartHeight As String = ""

                            Dim lWidth As Integer
                            Dim lHeight As Integer

                            ' Control pixels are converted to points at 0.75, which matches 72
                            ' points per inch over 96 pixels per inch. For example, a 400 by 300
                            ' px chart becomes 300 by 225 pt.
                            lWidth = CType(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Width * 0.75, Integer)
                            ' Converted the same way as the width. CType to Integer rounds halves
                            ' to the even neighbour, so 301 px gives 225.75, which rounds to 226
                            ' pt.
                            lHeight = CType(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Height * 0.75, Integer)

                            ' Integers go into String variables by implicit conversion, which
                            ' Option Strict Off allows.
                            lChartWidth = lWidth
                            lChartHeight = lHeight

                            ' Height and width are both written in points.
                            .WriteElementString("Height", lChartHeight & "pt")
                            .WriteElementString("Width", lChartWidth & "pt")

                            .WriteStartElement("Title")
                            ' The chart title and the static series label both use the graph name.
                            .WriteElementString("Caption", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.GraphName)
                            .WriteStartElement("Style")
                            ' The title font comes from the graph source control's own font.
                            .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Font.FontFamily.Name)
                            ' CInt rounds to the nearest whole point, with halves going to the
                            ' even neighbour, so 8.25 gives 8pt and 9.5 gives 10pt.
                            .WriteElementString("FontSize", CInt(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Font.Size) & "pt")

                            lFontWeight = "Normal"

                            ' Font.Style is compared for exact equality, so a combined style such
                            ' as Bold with Italic matches neither test and the weight stays
                            ' Normal.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Font.Style = FontStyle.Bold Then lFontWeight = "Bold"
                            ' Regular sets Normal again. Italic or Underline alone match neither
                            ' test and stay Normal.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Font.Style = FontStyle.Regular Then lFontWeight = "Normal"


                            .WriteElementString("FontWeight", lFontWeight)
                            ' Closes the title's Style, then Title.
                            .WriteEndElement()
                            .WriteEndElement()


                            ' The chart uses the report's default palette, so series colors are
                            ' not carried over from the control.
                            .WriteElementString("Palette", "Default")
                            ' The chart reads the same data set as its matrix.
                            .WriteElementString("DataSetName", "SetG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName))

                            .WriteStartElement("Style")

                            ' Reset so the gradient of one chart does not carry into the next.
                            lBackgroundGradient = "None"

                            ' The tests run from top to bottom, and a later match replaces an
                            ' earlier one. For a value tested more than once, the last assignment
                            ' is the one written. A value that matches no test stays None.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 4 Then lBackgroundGradient = "VerticalCenter"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 2 Then lBackgroundGradient = "HorizontalCenter"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 8 Then lBackgroundGradient = "DiagonalRight"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 6 Then lBackgroundGradient = "DiagonalLeft"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 10 Then lBackgroundGradient = "Center"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 9 Then lBackgroundGradient = "Center"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 3 Then lBackgroundGradient = "TopBottom"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 4 Then lBackgroundGradient = "TopBottom"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 1 Then lBackgroundGradient = "LeftRight"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 2 Then lBackgroundGradient = "LeftRight"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.Gradient = 10 Then lBackgroundGradient = "Center"

                            ' The start color comes from BackColor1 and the end color from
                            ' BackColor2.
                            .WriteElementString("BackgroundColor", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.BackColor1))
                            .WriteElementString("BackgroundGradientEndColor", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.BackColor2))
                            ' BackgroundColor and BackgroundGradientEndColor are written for every
                            ' chart. The gradient type decides whether the end color is used, and
                            ' "None" leaves it unused.
                            .WriteElementString("BackgroundGradientType", lBackgroundGradient)
                            .WriteEndElement()

                            ' A Legend element is written in both branches.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Visible = True Then

                              .WriteStartElement("Legend")

                              ' A visible legend carries its font, alignment, border and
                              ' background over from the control. A hidden legend is written with
                              ' only Visible set to false.
                              .WriteElementString("Visible", "true")

                              .WriteStartElement("Style")

                              ' The legend's font family comes from the chart control's legend
                              ' style.
                              .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Font.Name)
                              ' The size is converted with CType to String, so a size of 8.25 is
                              ' written as 8.25pt. The title's size, by contrast, is rounded by
                              ' CInt.
                              .WriteElementString("FontSize", CType(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Font.Size, String) & "pt")

                              lFontWeight = "Normal"
                              ' The same exact-match weight rule as for the title.
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Font.Style = FontStyle.Bold Then lFontWeight = "Bold"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Font.Style = FontStyle.Regular Then lFontWeight = "Normal"

                              .WriteElementString("FontWeight", lFontWeight)


                              ' Reset to Left before the mapping.
                              lHTextAlign = "Left"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Center Then lHTextAlign = "Center"
                              ' General is passed through as the text General.
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.General Then lHTextAlign = "General"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Far Then lHTextAlign = "Right"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.HorizontalAlignment = C1.Win.C1Chart.AlignHorzEnum.Near Then lHTextAlign = "Left"


                              ' Near and any alignment not listed become Left, and Far becomes
                              ' Right.
                              .WriteElementString("TextAlign", lHTextAlign)

                              ' Any vertical alignment other than Top or Bottom gives Middle.
                              lTextAlign = "Middle"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Top Then lTextAlign = "Top"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Bottom Then lTextAlign = "Bottom"

                              .WriteElementString("VerticalAlign", lTextAlign)
                              .WriteStartElement("BorderColor")
                              ' Border color from the legend style's border.
                              .WriteElementString("Default", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.Color))
                              .WriteEndElement()

                              ' Reset to Solid before mapping the legend border.
                              lStyleString = "Solid"

                              ' The value in this first test keeps Solid, and so does any value
                              ' not listed below. The numeric enum values are compared directly.
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(3, C1.Win.C1Chart.BorderStyleEnum) Then

                              Else

                                If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(10, C1.Win.C1Chart.BorderStyleEnum) Then lStyleString = "Double"
                                If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(5, C1.Win.C1Chart.BorderStyleEnum) Then lStyleString = "Inset"
                                If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(11, C1.Win.C1Chart.BorderStyleEnum) Then lStyleString = "Dotted"
                                If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(8, C1.Win.C1Chart.BorderStyleEnum) Then lStyleString = "Groove"
                                If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.BorderStyle = CType(1, C1.Win.C1Chart.BorderStyleEnum) Then lStyleString = "None"
                              End If

                              .WriteStartElement("BorderStyle")
                              .WriteElementString("Default", lStyleString)
                              .WriteEndElement()

                              .WriteStartElement("BorderWidth")
                              ' The legend border thickness is written in points.
                              .WriteElementString("Default", CStr(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.Border.Thickness) + "pt")
                              .WriteEndElement()

                              ' The same gradient mapping as the chart background, with the same
                              ' last-match rule.
                              lBackgroundGradient = "None"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(4, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "VerticalCenter"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(2, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "HorizontalCenter"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(8, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "DiagonalRight"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(6, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "DiagonalLeft"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(10, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "Center"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(9, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "Center"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(3, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "TopBottom"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(4, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "TopBottom"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(1, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "LeftRight"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(2, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "LeftRight"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.GradientStyle = CType(10, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "Center"

                              ' Start and end background colors of the legend.
                              .WriteElementString("BackgroundColor", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.BackColor))
                              .WriteElementString("BackgroundGradientEndColor", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Style.BackColor2))
                              .WriteElementString("BackgroundGradientType", lBackgroundGradient)

                              ' East and any other compass value keep the default RightCenter
                              ' position.
                              Dim lCompass As String = "RightCenter"
                              'TopLeft, TopCenter, TopRight, LeftCenter, RightCenter, BottomLeft, BottomCenter, BottomRight 
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.North Then lCompass = "TopCenter"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.South Then lCompass = "BottomCenter"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.West Then lCompass = "LeftCenter"

                              ' Closes the legend's Style.
                              .WriteEndElement()

                              ' Position is written after the legend's Style element closes, as a
                              ' sibling of Style inside Legend.
                              .WriteElementString("Position", lCompass)

                              ' Table is the default layout. Orientation values not listed below
                              ' also give Table.
                              Dim lLayout As String = "Table"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Orientation = CType(0, C1.Win.C1Chart.LegendOrientationEnum) Then lLayout = "Table"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Orientation = CType(1, C1.Win.C1Chart.LegendOrientationEnum) Then lLayout = "Column"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Orientation = CType(4, C1.Win.C1Chart.LegendOrientationEnum) Then lLayout = "Column"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Orientation = CType(2, C1.Win.C1Chart.LegendOrientationEnum) Then lLayout = "Row"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Legend.Orientation = CType(3, C1.Win.C1Chart.LegendOrientationEnum) Then lLayout = "Row"

                              .WriteElementString("Layout", lLayout)
                              ' Closes Legend.
                              .WriteEndElement()
                            Else
                              ' A hidden legend carries only Visible set to false.
                              .WriteStartElement("Legend")
                              .WriteElementString("Visible", "false")
                              .WriteEndElement()
                            End If

                            ' The chart type is taken from the first chart group only. Bar, Polar,
                            ' Radar and any type not listed become Column, and XYPlot becomes
                            ' Line.
                            Select Case lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartType

                              Case C1.Win.C1Chart.Chart2DTypeEnum.Area
                                lGraphType = "Area"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.Bar
                                lGraphType = "Column"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.Bubble
                                lGraphType = "Bubble"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.Candle
                                lGraphType = "Candle"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.Gantt
                                lGraphType = "Gantt"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.HiLo
                                lGraphType = "HiLo"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.HiLoOpenClose
                                lGraphType = "HiLoOpenClose"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.Histogram
                                lGraphType = "Histogram"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.Pie
                                lGraphType = "Pie"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.Polar
                                lGraphType = "Column"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.Radar
                                lGraphType = "Column"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.Step
                                lGraphType = "Step"
                              Case C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
                                lGraphType = "Line"
                              Case Else
                                lGraphType = "Column"
                            End Select

                            ' Only the first chart group's Stacked flag decides the subtype.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).Stacked = True Then
                              ' A stacked first chart group gives the Stacked subtype.
                              lSubType = "Stacked"
                            Else
                              lSubType = "Plain"
                            End If

                            ' Pie is always written as Plain, so a stacked setting on the chart
                            ' group does not carry over.
                            If lGraphType = "Pie" Then
                              lSubType = "Plain"
                            End If

                            ' Type and Subtype are written after the Legend element.
                            .WriteElementString("Type", lGraphType)

                            .WriteElementString("Subtype", lSubType)

                            ' ThreeDProperties is always written. When neither 3D nor visual
                            ' effects are on, it holds only Shading and WallThickness.
                            .WriteStartElement("ThreeDProperties")
                            ' Rotation and inclination come from Show3DRotation and Show3DDepth,
                            ' written as plain integers.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Show3D = True Then

                              ' Rotation and inclination are the raw integer settings from the
                              ' graph source.
                              .WriteElementString("Enabled", "true")
                              .WriteElementString("Rotation", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Show3DRotation.ToString)
                              .WriteElementString("Inclination", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Show3DDepth.ToString)
                            End If
                            ' With visual effects on and 3D off, 3D is still enabled, with
                            ' rotation and inclination both 0. With both on, Enabled, Rotation and
                            ' Inclination come only from the 3D block above, and DrawingStyle is
                            ' added.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.CPGraph2DSetting.CPGraph2DChart.CPGraph2DSetting.CPGraph2DVisualEffects.Enabled = True Then
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Show3D = False Then
                                .WriteElementString("Enabled", "true")
                                .WriteElementString("Rotation", "0")
                                .WriteElementString("Inclination", "0")
                              End If
                              .WriteElementString("DrawingStyle", "Cylinder")
                            End If
                            ' Shading and wall thickness are written whether or not 3D is enabled.
                            .WriteElementString("Shading", "Real")
                            ' WallThickness is 0 for every chart.
                            .WriteElementString("WallThickness", "0")

                            .WriteEndElement()

                            ' The PlotArea style draws on two sources: border settings come from
                            ' the chart area style settings, and the background comes from the
                            ' chart control's plot area.
                            .WriteStartElement("PlotArea")

                            .WriteStartElement("Style")

                            .WriteStartElement("BorderColor")
                            ' Border color from the chart area style.
                            .WriteElementString("Default", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BorderColor))
                            .WriteEndElement()

                            lStyleString = "Solid"

                            ' The same numeric mapping as the legend border. The value in this
                            ' first test keeps Solid, and so does any value not listed.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BorderStyle = 3 Then

                            Else

                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BorderStyle = 10 Then lStyleString = "Double"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BorderStyle = 5 Then lStyleString = "Inset"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BorderStyle = 11 Then lStyleString = "Dotted"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BorderStyle = 8 Then lStyleString = "Groove"
                              If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BorderStyle = 1 Then lStyleString = "None"

                            End If

                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", lStyleString)
                            .WriteEndElement()

                            .WriteStartElement("BorderWidth")
                            ' A border width below 1 is written as 1pt, so the plot area border
                            ' never goes thinner than one point.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BorderWidth < 1 Then
                              .WriteElementString("Default", "1pt")
                            Else
                              ' For example, a border width of 2 becomes 2pt.
                              .WriteElementString("Default", CStr(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BorderWidth) + "pt")
                            End If

                            .WriteEndElement()


                            ' Reset, then the same gradient mapping, this time read from the plot
                            ' area's GradientStyle.
                            lBackgroundGradient = "None"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(4, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "VerticalCenter"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(2, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "HorizontalCenter"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(8, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "DiagonalRight"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(6, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "DiagonalLeft"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(10, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "Center"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(9, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "Center"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(3, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "TopBottom"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(4, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "TopBottom"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(1, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "LeftRight"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(2, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "LeftRight"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.GradientStyle = CType(10, C1.Win.C1Chart.GradientStyleEnum) Then lBackgroundGradient = "Center"

                            ' Start and end background colors of the plot area, taken from the
                            ' chart control.
                            .WriteElementString("BackgroundColor", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.BackColor))
                            .WriteElementString("BackgroundGradientEndColor", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.ChartArea.PlotArea.BackColor2))
                            .WriteElementString("BackgroundGradientType", lBackgroundGradient)

                            ' The plot area text uses the chart control's font, rounded to whole
                            ' points by CInt.
                            .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.FontFamily.Name)
                            .WriteElementString("FontSize", CInt(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Size) & "pt")

                            lFontWeight = "Normal"

                            ' The same exact-match weight rule as for the title.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Bold Then lFontWeight = "Bold"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Regular Then lFontWeight = "Normal"

                            .WriteElementString("FontWeight", lFontWeight)
                            ' The text color is the chart area style's fore color. The same color
                            ' is used for every axis style below.
                            .WriteElementString("Color", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.ForeColor))
                            .WriteEndElement()
                            .WriteEndElement()

                            ' Category axis: a fixed title, grid lines that follow the X setting,
                            ' and a minimum of 0.
                            .WriteStartElement("CategoryAxis")
                            .WriteStartElement("Axis")
                            ' The axis title is a fixed literal, the same for every chart. Nothing
                            ' from the control is used for it.
                            .WriteElementString("Title", "Naslov od category axis")

                            .WriteStartElement("MajorGridLines")
                            ' ShowGridLines is written only when X grid lines are on. Otherwise it
                            ' is left out and the schema default applies.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.GridLinesAxisX = True Then
                              .WriteElementString("ShowGridLines", "true")
                            End If
                            ' Major grid line style: solid, using the chart font and the chart
                            ' area fore color.
                            .WriteStartElement("Style")
                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()
                            .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.FontFamily.Name)
                            .WriteElementString("FontSize", CInt(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Size) & "pt")

                            lFontWeight = "Normal"

                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Bold Then lFontWeight = "Bold"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Regular Then lFontWeight = "Normal"


                            .WriteElementString("FontWeight", lFontWeight)
                            .WriteElementString("Color", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.ForeColor))
                            .WriteEndElement()
                            .WriteEndElement()

                            ' Minor grid lines follow the same X setting as the major ones, so
                            ' either both are shown or both are left to the default.
                            .WriteStartElement("MinorGridLines")
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.GridLinesAxisX = True Then
                              .WriteElementString("ShowGridLines", "true")
                            End If
                            .WriteStartElement("Style")
                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()
                            .WriteStartElement("BorderColor")
                            ' The minor grid line color comes from the graph source's ForeColor,
                            ' which the major grid lines do not set.
                            .WriteElementString("Default", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.ForeColor))
                            .WriteEndElement()

                            .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.FontFamily.Name)
                            .WriteElementString("FontSize", CInt(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Size) & "pt")

                            lFontWeight = "Normal"

                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Bold Then lFontWeight = "Bold"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Regular Then lFontWeight = "Normal"


                            .WriteElementString("FontWeight", lFontWeight)
                            .WriteElementString("Color", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.ForeColor))
                            .WriteEndElement()
                            .WriteEndElement()

                            ' Tick marks are placed outside on every chart.
                            .WriteElementString("MajorTickMarks", "Outside")

                            ' Both axes start at 0, so negative values fall below the visible
                            ' range.
                            .WriteElementString("Min", "0")
                            .WriteElementString("Visible", "true")

                            ' Axis line style: solid, colored with the graph source's ForeColor.
                            .WriteStartElement("Style")
                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()
                            .WriteStartElement("BorderColor")
                            .WriteElementString("Default", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.ForeColor))
                            .WriteEndElement()

                            .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.FontFamily.Name)
                            .WriteElementString("FontSize", CInt(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Size) & "pt")

                            lFontWeight = "Normal"

                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Bold Then lFontWeight = "Bold"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Regular Then lFontWeight = "Normal"


                            .WriteElementString("FontWeight", lFontWeight)
                            .WriteElementString("Color", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.ForeColor))
                            .WriteEndElement()

                            ' Closes Axis, then CategoryAxis.
                            .WriteEndElement()
                            .WriteEndElement()

                            ' The value axis is built like the category axis, but it follows the Y
                            ' grid line setting.
                            .WriteStartElement("ValueAxis")
                            .WriteStartElement("Axis")
                            ' A fixed literal title, the same for every chart.
                            .WriteElementString("Title", "Title od value axis")

                            '<MajorGridLines>

                            .WriteStartElement("MajorGridLines")

                            ' The value axis grid lines follow the Y setting in the same way.
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.GridLinesAxisY = True Then
                              .WriteElementString("ShowGridLines", "true")
                            End If

                            .WriteStartElement("Style")
                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()
                            .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.FontFamily.Name)
                            .WriteElementString("FontSize", CInt(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Size) & "pt")

                            lFontWeight = "Normal"

                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Bold Then lFontWeight = "Bold"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Regular Then lFontWeight = "Normal"

                            .WriteElementString("FontWeight", lFontWeight)
                            .WriteElementString("Color", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.ForeColor))
                            .WriteEndElement()
                            .WriteEndElement()

                            ' Minor grid lines follow the same Y setting.
                            .WriteStartElement("MinorGridLines")

                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.GridLinesAxisY = True Then
                              .WriteElementString("ShowGridLines", "true")
                            End If

                            .WriteStartElement("Style")
                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()
                            .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.FontFamily.Name)
                            .WriteElementString("FontSize", CInt(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Size) & "pt")

                            lFontWeight = "Normal"

                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Bold Then lFontWeight = "Bold"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Regular Then lFontWeight = "Normal"

                            .WriteElementString("FontWeight", lFontWeight)
                            .WriteElementString("Color", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.ForeColor))
                            .WriteEndElement()
                            .WriteEndElement()

                            .WriteElementString("MajorTickMarks", "Outside")
                            .WriteElementString("Min", "0")
                            ' Margin and Scalar are set only on the value axis.
                            .WriteElementString("Margin", "true")
                            .WriteElementString("Visible", "true")
                            .WriteElementString("Scalar", "true")

                            .WriteStartElement("Style")
                            .WriteStartElement("BorderStyle")
                            .WriteElementString("Default", "Solid")
                            .WriteEndElement()
                            .WriteStartElement("BorderColor")
                            .WriteElementString("Default", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.ForeColor))
                            .WriteEndElement()

                            .WriteElementString("FontFamily", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.FontFamily.Name)
                            .WriteElementString("FontSize", CInt(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Size) & "pt")

                            lFontWeight = "Normal"

                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Bold Then lFontWeight = "Bold"
                            If lQueryDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl.Font.Style = FontStyle.Regular Then lFontWeight = "Normal"


                            .WriteElementString("FontWeight", lFontWeight)
                            .WriteElementString("Color", GetHTMLColor(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.ForeColor))
                            .WriteEndElement()
                            ' These three calls close the axis Style, Axis and ValueAxis.
                            .WriteEndElement()
                            .WriteEndElement()


                            ' Series groupings: one dynamic series per resolved row level, then
                            ' the static series labelled with the graph name.
                            .WriteStartElement("SeriesGroupings")

                            ' Each row field becomes a dynamic series grouping and each column
                            ' field a dynamic category grouping, in the same order as the matrix
                            ' groupings. Levels that cannot be resolved are skipped here as well.
                            If lRowFieldsParent.Count > 0 Then
                              For lFieldIndex1 = 0 To lRowFieldsParent.Count - 1
                                Dim lLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                                ' Looked up again so that levels which do not resolve are skipped.
                                lLevel = lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(lRowFieldsSource(lFieldIndex1))
                                If lLevel Is Nothing = False Then

                                  .WriteStartElement("SeriesGrouping")
                                  .WriteStartElement("DynamicSeries")
                                  .WriteStartElement("Grouping")
                                  ' For a field Time_Year, group 1 and a panel valid name P, the
                                  ' name is Time_YearChartSeriesGroupG1P.
                                  .WriteAttributeString("Name", lRowFieldsParent(lFieldIndex1) & "ChartSeriesGroupG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")

                                  .WriteStartElement("GroupExpressions")
                                  .WriteElementString("GroupExpression", "=Fields!" & lRowFieldsParent(lFieldIndex1) & ".Value")
                                  .WriteEndElement()
                                  .WriteEndElement()

                                  ' The series label shows the same field value it groups by.
                                  .WriteElementString("Label", "=Fields!" & lRowFieldsParent(lFieldIndex1) & ".Value")

                                  .WriteEndElement()
                                  .WriteEndElement()
                                End If
                              Next
                            End If

                            ' A static series with a single member always follows the dynamic
                            ' series, so the chart has one value series labelled with the graph
                            ' name.
                            .WriteStartElement("SeriesGrouping")
                            .WriteStartElement("StaticSeries")
                            .WriteStartElement("StaticMember")
                            ' The static member label is the graph name as literal text, not a
                            ' field expression.
                            .WriteElementString("Label", lQueryDashBoardSource.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.GraphName)
                            .WriteEndElement()
                            .WriteEndElement()
                            .WriteEndElement()
                            .WriteEndElement()

                            ' One dynamic category per resolved column level, in the same order as
                            ' the matrix column groupings.
                            .WriteStartElement("CategoryGroupings")

                            If lColFieldsParent.Count > 0 Then
                              For lFieldIndex1 = 0 To lColFieldsParent.Count - 1
                                Dim lLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                                lLevel = lQueryDashBoardSource.CubePlayerResultsTableSource.QueryTableResult.SelectedCube.LevelFromUniqueName(lColFieldsSource(lFieldIndex1))
                                If lLevel Is Nothing = False Then

                                  .WriteStartElement("CategoryGrouping")

                                  .WriteStartElement("DynamicCategories")

                                  .WriteStartElement("Grouping")
                                  ' Category groupings reuse the "ChartSeriesGroupG" suffix. Their
                                  ' names stay distinct from the series groupings as long as the
                                  ' same field does not appear on both rows and columns.
                                  .WriteAttributeString("Name", lColFieldsParent(lFieldIndex1) & "ChartSeriesGroupG" & lI.ToString & GetValidName(lQueryDashBoardSource.QueryDashBoardPanel.ItemName) & "")

                                  .WriteStartElement("GroupExpressions")
                                  .WriteElementString("GroupExpression", "=Fields!" & lColFieldsParent(lFieldIndex1) & ".Value")
                                  .WriteEndElement()
                                  .WriteEndElement()

                                  ' The category label shows the grouped field value.
                                  .WriteElementString("Label", "=Fields!" & lColFieldsParent(lFieldIndex1) & ".Value")

                                  .WriteEndElement()
                                  .WriteEndElement()
                                End If
                              Next
                            End If

                            ' Closes CategoryGroupings.
                            .WriteEndElement()

                            ' A single ChartSeries with a single DataPoint, so the chart plots one
                            ' value for each combination of series and category groups.
                            .WriteStartElement("ChartData")
                            .WriteStartElement("ChartSeries")
                            .WriteStartElement("DataPoints")
                            .WriteStartElement("DataPoint")

                            .WriteStartElement("DataValues")
                            .WriteStartElement("DataValue")
                            ' The data value sums the field whose name is GetValidName(GraphName).
                            ' It resolves only when some measure field written to the data set has
                            ' a caption that produces the same valid name.
                            .WriteElementString("Value", "=Sum(Fields!" & GetValidName(lQueryDashBoardSource.CubePlayerResultsGraph2DSource.QueryGraph2DAllMember.GraphName) & ".Value)")
                            .WriteEndElement()
                            .WriteEndElement()

                            ' DataLabel and Marker are written as empty elements.
                            .WriteElementString("DataLabel", "")
                            .WriteElementString("Marker", "")
                            ' Closes DataPoint, DataPoints, ChartSeries, ChartData and finally
                            ' Chart.
                            .WriteEndElement()
                            .WriteEndElement()
                            .WriteEndElement()
                            .WriteEndElement()
                            .WriteEndElement()


                          End If

                        End If
                      End If
                    End If
                  End If
                End If
              End If
            Next
          End If
        Next

        ' Closes ReportItems, Body and Report, in that order.
        .WriteEndElement()
        .WriteEndElement()
        .WriteEndElement()

        ' Flushed so the memory stream holds the whole document before it is copied to the file
        ' and, later, to the server.
        .Flush()
      End With

      ' The path parts are built below. The directory is named with a GUID under the mail
      ' directory.
      Dim lDirectoryName As String = ""
      Dim lFileName As String = ""
      Dim lValidName As String
      ' ItemName becomes the default report name shown in the dialog, and the user may change it
      ' there.
      lValidName = CType(CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard).ItemName, String)

      ' Every export gets its own GUID-named subfolder of the mail directory. If a folder with
      ' that name already exists it is deleted with its contents and created again, so the folder
      ' always holds just this file.
      lDirectoryName = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
      ' The file is named from ItemName, with characters not allowed in file names replaced by
      ' underscores, and an .xml extension. GetValidName is not applied here.
      lFileName = lDirectoryName & "\" & String.Join("_", lValidName.Split(System.IO.Path.GetInvalidFileNameChars())) & ".xml"

      ' A new folder is created for every export.
      Dim lDirectory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(lDirectoryName)
      ' Deleting recursively means anything already inside a folder with this name is removed.
      If lDirectory.Exists Then lDirectory.Delete(True)
      ' Recreated after the possible delete, so the folder exists and is empty before the file is
      ' written.
      lDirectory.Create()

      ' FileMode.Create makes the file or overwrites it. The folder was just created empty, so
      ' here the file is always new.
      Dim lFileStream As System.IO.FileStream = New System.IO.FileStream(lFileName, IO.FileMode.Create)
      ' WriteTo copies the stream's entire buffer no matter where its position is, so there is no
      ' need to rewind after writing.
      lMemoryStream.WriteTo(lFileStream)
      ' Closes the file and releases it before the dialog opens.
      lFileStream.Close()

      ' These keep their defaults unless the dialog reports OK.
      Dim lServerName As String = ""
      Dim lFolder As String = ""
      ' Stays False unless the user ticks the overwrite box and confirms.
      Dim lReplace As Boolean

      ' A new dialog is created for each export and disposed right after use.
      Dim lDialogExportToReportServer As DialogExportToReportServer = New DialogExportToReportServer
      ' Fills the dialog in advance with the dashboard's ItemName.
      lDialogExportToReportServer.ItemName = lValidName
      ' If the dialog is cancelled, lServerName stays empty. Publishing is then skipped, but the
      ' local copy already written is kept.
      lDialogExportToReportServer.ShowDialog(FormMain.MainForm)
      ' DialogOk is read instead of the return value of ShowDialog.
      If lDialogExportToReportServer.DialogOk = True Then
        ' The report is published under the name from the dialog, which may differ from the local
        ' file name.
        lValidName = lDialogExportToReportServer.ItemName
        lServerName = lDialogExportToReportServer.ItemServer
        lFolder = lDialogExportToReportServer.ItemLocation
        ' The overwrite box decides whether a report with the same name in the folder is replaced.
        lReplace = lDialogExportToReportServer.ChkOverwrite.Checked
      End If

      ' The dialog is closed, removed from the main form's owned forms, and disposed, whether the
      ' user pressed OK or not.
      lDialogExportToReportServer.Close()
      ' Removed from the owned forms so the main form no longer keeps the dialog once it is
      ' disposed.
      FormMain.MainForm.RemoveOwnedForm(lDialogExportToReportServer)
      lDialogExportToReportServer.Dispose()
      ' Cleared so the variable no longer refers to the disposed dialog.
      lDialogExportToReportServer = Nothing

      ' This inner Try covers only publishing. A server error shows its own message and still
      ' reaches the stream Close below.
      Try
        ' Exit Try jumps past the inner End Try, so the memory stream is still closed on this
        ' path.
        If lServerName = "" Then Exit Try
        ' An empty name, for example after the user clears the name in the dialog, also skips
        ' publishing.
        If lValidName = "" Then Exit Try

        Dim lServer As GarroTix.ReportingServices.ObjectModel.Server
        ' The server is looked up by the name the dialog returned. If that lookup gives Nothing,
        ' publishing is skipped without a message.
        lServer = FormMain.MainForm.ReportClient.Servers.Item(lServerName)
        ' Nothing is published when no server of that name is registered.
        If lServer Is Nothing = False Then

          ' An existing connection is reused. Connect is called only when the server is not
          ' already connected.
          If lServer.IsConnected = False Then
            Dim lErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            Dim lCredentials As System.Net.ICredentials = Nothing

            ' The connection is made with Nothing credentials. Whether it worked is read from
            ' IsConnected just below, not from lErrorInfo.
            lServer.Connect(lCredentials, lErrorInfo)
          End If

          ' If the connection attempt did not succeed, the report is not published and no message
          ' is shown.
          If lServer.IsConnected = True Then

            ' CreateReport returns an array of warnings, which is held here.
            Dim lPaths As GarroTix.ReportingServices.ReportingServices2005.Warning() = Nothing

            ' An empty folder publishes the report at the server root "/".
            If lFolder = "" Then
              ' ToArray also returns the full content regardless of position. The stream is still
              ' open at this point, because it is only closed after the publish step.
              lPaths = CType(lServer, GarroTix.ReportingServices.ReportingServices2005.ReportingService2005).CreateReport(lValidName, "/", lReplace, lMemoryStream.ToArray(), Nothing)
            Else
              ' The folder path from the dialog is passed exactly as given.
              lPaths = CType(lServer, GarroTix.ReportingServices.ReportingServices2005.ReportingService2005).CreateReport(lValidName, lFolder, lReplace, lMemoryStream.ToArray(), Nothing)
            End If

            ' Each warning becomes a numbered line, for example "1: message". An empty array still
            ' shows the message box, with no text in it.
            If lPaths Is Nothing = False Then
              ' Builds one message from all the warnings.
              Dim lMessage As String = ""
              Dim lCount As Integer = 0

              For Each lWarning As GarroTix.ReportingServices.ReportingServices2005.Warning In lPaths
                lCount = lCount + 1
                ' With two warnings A and B, the text is "1: A " and then "2: B ", each followed
                ' by a carriage return and line feed.
                lMessage = lMessage & String.Format("{0}: {1} {2}", lCount, lWarning.Message, ChrW(13) & ChrW(10))
              Next

              ' The box uses the Exclamation icon and has only an OK button.
              MessageBox.Show(lMessage, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

          End If
        End If
      Catch ex As System.Exception
        ' Publishing errors are reported here, inside the outer Try, so the local file stays on
        ' disk and the memory stream is still closed afterwards.
        MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      ' Closed here after publishing, or after publishing was skipped or failed. This line is not
      ' reached when an error occurs before the inner Try.
      lMemoryStream.Close()

    Catch ex As System.Exception
      ' Errors raised while building or saving the report land here. The cursor is reset below in
      ' either case.
      MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Try
    ' Both Try blocks catch every exception, so this line is reached on every path that returns
    ' normally from the guards.
    FormMain.MainForm.Cursor = Cursors.Default
  End Sub

#End Region

End Class
End Namespace
