' Builds a printable C1PrintDocument out of OLAP query output: page header and footer from the
' extended page settings, outline and info tables for dashboards, static reports and query
' results, result grids and charts. A handler on DocumentStarting re-applies the page settings at
' the start of every generation, so the settings object must be filled in before Generate runs.
' For grids, the grid is first rendered into a temporary document with merging switched off. The
' table cells counted on each of its pages give how many columns and rows fall on each page.
' Custom merged ranges are then added for the fixed header rows and columns, and none of them
' crosses a page boundary. Charts are copied and scaled to fit the printable area, using the
' header, footer and logo measurements that page setup recorded in shared fields.
Imports C1.C1Preview
Imports C1.Win.C1FlexGrid
Imports System.Drawing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd


    Public Class QueryContextPrintDocument : Inherits C1PrintDocument

#Region " * Constants, Variables, Enums * "


        ''' <summary>
        ''' Default header markers, in the form GetText expands them from DocumentInfo: window
        ''' title, author, company, short and long date, short and long time.
        ''' </summary>
        Public Const CON_HEADERTEXT As String = "&w, &author, &company, &d, &D, &t, &T"
        Public Const CON_FOOTERTEXT As String = "Page &p of &P"

        ''' <summary>
        ''' Kept only through the ColumnBehaviour property; the constructor starts it at
        ''' cbMaintaintSize.
        ''' </summary>
        Public Enum ColumnBehaviourEnum
            cbFitToPage
            cbMaintaintSize
        End Enum

        ''' <summary>
        ''' Chosen independently for header cells (HeaderStyle) and data cells (DataStyle); both
        ''' start as hsOriginal in the constructor.
        ''' </summary>
        Public Enum CellStyleEnum
            hsOriginal
            hsGrayscale
            hsCustom
        End Enum

        ''' <summary>
        ''' Table appearance options are held here for callers through the public properties further
        ''' down.
        ''' </summary>
        Private mn_ColumnBehaviour As ColumnBehaviourEnum
        Private mn_HdrStyle As CellStyleEnum
        Private mo_HdrBackColor As Color
        Private mo_HdrForeColor As Color

        Private mn_DataStyle As CellStyleEnum
        Private mo_DataBackColor As Color
        Private mo_DataForeColor As Color
        Private mb_ColumnHeaderEachPage As Boolean
        Private mb_RowHeaderEachPage As Boolean
        ''' <summary>
        ''' When both results are set, ReprocessMergingOfHeaders takes the fixed row and column
        ''' counts from the table result and ignores the static result.
        ''' </summary>
        Private mvarQueryTableResult As QueryContext.QueryTableResult
        Private mvarQueryStaticResult As QueryContext.QueryStaticResult
        ''' <summary>
        ''' Created in the constructor and never reassigned, so PageSettingsExtended never returns
        ''' Nothing and callers change its members in place.
        ''' </summary>
        Private mvarPageSettingsExtended As QueryContextPageSettings
        ''' <summary>
        ''' Heights in millimetres of the header and footer separator lines (5 when present, 0
        ''' otherwise), subtracted from the printable height in GetScaleFactor.
        ''' </summary>
        Private hBottomLine As Integer = 0
        Private fBottomLine As Integer = 0
        ''' <summary>
        ''' Pixel size of the loaded company logo; AdaptPageLayoutToExtendedPageSettings resets both
        ''' to 0 on each generation, so a removed logo no longer shrinks charts.
        ''' </summary>
        Private imageHeight As Integer = 0
        Private imageWidth As Integer = 0
        ''' <summary>
        ''' Fixed 25-pixel allowances set when header or footer text exists; GetScaleFactor
        ''' subtracts them, together with imageHeight, after converting millimetres to screen
        ''' pixels.
        ''' </summary>
        Private headerHeight As Integer = 0
        Private footerHeight As Integer = 0

        ' for example filter
        Private mvarFilters As String = String.Empty

        ''' <summary>
        ''' Substituted for the [ReportName] marker in header and footer text by ReplaceMarker.
        ''' </summary>
        Private mvarReportName As String = String.Empty

        ''' <summary>
        ''' Substituted for the [Author] marker by ReplaceMarker; GetText's &amp;author marker reads
        ''' DocumentInfo.Author instead.
        ''' </summary>
        Private mvarAuthor As String = String.Empty

        ' used when merging cells on printouts, if the current table was created with the Flexgrid,
        ' because the Flexgrid's print implementation doesn't have cell merge support I had to implement my own.
        Private FixedRowsCount As Integer = 0
        ''' <summary>
        ''' Filled by ReprocessMergingOfHeaders; they bound how many leading grid rows and columns
        ''' receive per-page merged ranges, so with both at 0 no header merges are added.
        ''' </summary>
        Private FixedColsCount As Integer = 0

        ''' <summary>
        ''' When True, GetScaleFactor and InsertC1Chart2D show message boxes listing the page and
        ''' chart sizes used for scaling.
        ''' </summary>
        Private ShowSizeTrace As Boolean = False

#End Region


#Region "Page Setup Procedures"

        ''' <summary>
        ''' Runs from the DocumentStarting handler before any content is laid out. The header is
        ''' built when either header text or a logo exists, and the footer only when footer text
        ''' exists. The title page layout comes last because SetFirstPageHeaderAndFooter clones the
        ''' default layout that the first two steps have just set.
        ''' </summary>
        Private Sub AdaptPageLayoutToExtendedPageSettings()

            'set the page header and footer
            headerHeight = 0
            ' Cleared before SetPageHeader so GetScaleFactor never uses the logo size of an
            ' earlier generation.
            imageHeight = 0
            imageWidth = 0
            ' Or evaluates both sides, but IsNullOrEmpty accepts Nothing, so an unset HeaderText
            ' or CompanyLogo simply counts as empty.
            If Not String.IsNullOrEmpty(mvarPageSettingsExtended.HeaderText) Or _
                    Not String.IsNullOrEmpty(mvarPageSettingsExtended.CompanyLogo) Then

                Me.SetPageHeader()
            Else
                ' With no header, the separator line height must not be subtracted from the chart
                ' area.
                hBottomLine = 0
                PageLayouts.Default.PageHeader = Nothing
            End If

            If Not String.IsNullOrEmpty(mvarPageSettingsExtended.FooterText) Then
                Me.SetPageFooter()
            Else
                ' Without footer text both footer measurements go to zero, so charts may use that
                ' space.
                fBottomLine = 0
                footerHeight = 0
                PageLayouts.Default.PageFooter = Nothing
            End If

            If mvarPageSettingsExtended.ShowTitlePage Then

                ' Must follow the default header/footer setup, because the first-page layout
                ' starts as a clone of the default one.
                Me.SetFirstPageHeaderAndFooter()
            Else
                ' Without a title page the first page falls back to the default layout and its
                ' header and footer.
                PageLayouts.FirstPage = Nothing

            End If

        End Sub

        ''' <summary>
        ''' Builds the default page header as a RenderArea stacked top to bottom: logo, text, then a
        ''' 5 mm box holding a horizontal rule. Which parts appear depends on whether CompanyLogo
        ''' and HeaderText are empty, so three branches are used. The rule sits at a third of its
        ''' box height when both parts exist and at half otherwise. The branches also record the
        ''' logo pixel size and the 25-pixel text allowance for GetScaleFactor.
        ''' </summary>
        Private Sub SetPageHeader()
            Dim hPageLine As New RenderLine
            Dim hwrapStaff As New RenderArea
            Dim hFont As New Font(MyBase.Style.Font.FontFamily, 10, FontStyle.Regular, MyBase.Style.Font.Unit)
            Dim hImage As Bitmap
            Dim hCompanyLogo As RenderImage = Nothing
            Dim hHeaderText As RenderText = Nothing
            Dim hImageAlignment As ImageAlign

            ' The rule is 0.1 mm thick and runs from the left edge to the full width of its 5 mm
            ' high box, which itself spans the parent width.
            hPageLine.Style.ShapeLine = New LineDef("0.1mm", Color.Black)
            hPageLine.Width = "parent.width"
            hPageLine.Height = "5mm"
            hPageLine.Line.X1 = 0
            hPageLine.Line.X2 = "width"
            Try
                ' Converts the 5 mm box height to millimetres and stores it as an Integer, giving
                ' 5; any conversion exception leaves the previous value.
                hBottomLine = hPageLine.Height.ConvertUnit(UnitTypeEnum.Mm)
            Catch ex As Exception
            End Try

            If Not String.IsNullOrEmpty(mvarPageSettingsExtended.CompanyLogo) And Not String.IsNullOrEmpty(mvarPageSettingsExtended.HeaderText) Then
                hPageLine.Line.Y1 = "height / 3"
                hPageLine.Line.Y2 = "height / 3"
                ' CompanyLogo is used as an image file path, so the Bitmap constructor loads the
                ' logo from disk here; a load failure raises an exception that this method does
                ' not catch.
                hImage = New Bitmap(mvarPageSettingsExtended.CompanyLogo)
                If hImage IsNot Nothing Then
                    imageHeight = hImage.Height
                    imageWidth = hImage.Width
                End If
                ' Horizontal placement of the logo comes from CompanyLogoAlignment and vertical
                ' placement is centred; the remaining flags are passed exactly as listed.
                hImageAlignment = New ImageAlign(mvarPageSettingsExtended.CompanyLogoAlignment, ImageAlignVertEnum.Center, False, False, True, False, False)
                hCompanyLogo = New RenderImage(hImage, hImageAlignment)
                hCompanyLogo.Width = "parent.width"
                hwrapStaff.Children.Add(hCompanyLogo)
                ' Markers in the header text are expanded once, when the header is built, so
                ' [CurrentDateShortFormat] shows the generation date on every page.
                hHeaderText = New RenderText(ReplaceMarker(mvarPageSettingsExtended.HeaderText), hFont, Color.Black, mvarPageSettingsExtended.HeaderAlignment)
                If Not String.IsNullOrEmpty(mvarPageSettingsExtended.HeaderText) Then
                    ' Only the text branches set headerHeight; a logo-only header contributes
                    ' imageHeight instead.
                    headerHeight = 25
                End If
                hwrapStaff.Children.Add(hHeaderText)

            ElseIf String.IsNullOrEmpty(mvarPageSettingsExtended.CompanyLogo) And Not String.IsNullOrEmpty(mvarPageSettingsExtended.HeaderText) Then

                hPageLine.Line.Y1 = "height / 2"
                hPageLine.Line.Y2 = "height / 2"
                hHeaderText = New RenderText(ReplaceMarker(mvarPageSettingsExtended.HeaderText), hFont, Color.Black, mvarPageSettingsExtended.HeaderAlignment)
                If Not String.IsNullOrEmpty(mvarPageSettingsExtended.HeaderText) Then
                    headerHeight = 25
                End If
                hwrapStaff.Children.Add(hHeaderText)

            ElseIf Not String.IsNullOrEmpty(mvarPageSettingsExtended.CompanyLogo) And String.IsNullOrEmpty(mvarPageSettingsExtended.HeaderText) Then

                hPageLine.Line.Y1 = "height / 2"
                hPageLine.Line.Y2 = "height / 2"
                hImage = New Bitmap(mvarPageSettingsExtended.CompanyLogo)
                If hImage IsNot Nothing Then
                    imageHeight = hImage.Height
                    imageWidth = hImage.Width
                End If
                hImageAlignment = New ImageAlign(mvarPageSettingsExtended.CompanyLogoAlignment, ImageAlignVertEnum.Center, False, False, True, False, False)
                hCompanyLogo = New RenderImage(hImage, hImageAlignment)
                hCompanyLogo.Width = "parent.width"
                hwrapStaff.Children.Add(hCompanyLogo)
            End If

            ' Added last so the rule is drawn beneath the logo and text.
            hwrapStaff.Children.Add(hPageLine)

            ' The caller only runs this method when at least one branch applies, so the header
            ' always holds the rule plus a logo, a text or both.
            PageLayouts.Default.PageHeader = hwrapStaff

        End Sub


        ''' <summary>
        ''' Substituted for the [Filter] marker by ReplaceMarker.
        ''' </summary>
        Public Property Filters() As String
            Get
                Return Me.mvarFilters
            End Get
            Set(ByVal value As String)
                Me.mvarFilters = value
            End Set
        End Property

        Public Property ReportName() As String
            Get
                Return Me.mvarReportName
            End Get
            Set(ByVal value As String)
                Me.mvarReportName = value
            End Set
        End Property

        Public Property Author() As String
            Get
                Return Me.mvarAuthor
            End Get
            Set(ByVal value As String)
                Me.mvarAuthor = value
            End Set
        End Property


        ''' <summary>
        ''' Expands four bracketed, case-sensitive markers in header or footer text. For example,
        ''' with ReportName "Sales", "[ReportName] ([CurrentDateShortFormat])" becomes "Sales ("
        ''' plus today's short date plus ")". The date comes from the clock at the moment of
        ''' replacement, unlike GetText, which uses DocumentInfo.CreationTime. String.Replace
        ''' removes a marker when its replacement is Nothing, but the properties start as empty
        ''' strings.
        ''' </summary>
        Private Function ReplaceMarker(ByVal text As String) As String
            Dim userText As String

            userText = text.Replace("[CurrentDateShortFormat]", Date.Now.ToShortDateString)
            userText = userText.Replace("[ReportName]", Me.ReportName)
            userText = userText.Replace("[Filter]", Me.Filters)
            userText = userText.Replace("[Author]", Me.Author)

            Return userText
        End Function

        ''' <summary>
        ''' Builds the default page footer. The 5 mm rule is added before the text, so the rule sits
        ''' above the footer line; this is the reverse of the header's order. It also records
        ''' fBottomLine (5) and the 25-pixel footerHeight that GetScaleFactor subtracts.
        ''' </summary>
        Private Sub SetPageFooter()
            Dim hPageLine As New RenderLine
            Dim hwrapStaff As New RenderArea
            Dim hFont As New Font(MyBase.Style.Font.FontFamily, 10, FontStyle.Regular, MyBase.Style.Font.Unit)
            Dim hFooterText As New RenderText(ReplaceMarker(mvarPageSettingsExtended.FooterText), hFont, Color.Black, mvarPageSettingsExtended.FooterAlignment)

            hPageLine.Style.ShapeLine = New LineDef("0.1mm", Color.Black)
            hPageLine.Width = "parent.width"
            hPageLine.Height = "5mm"
            hPageLine.Line.X1 = 0
            hPageLine.Line.X2 = "width"
            hPageLine.Line.Y1 = "height / 2"
            hPageLine.Line.Y2 = "height / 2"
            hwrapStaff.Children.Add(hPageLine)

            hwrapStaff.Children.Add(hFooterText)
            Try
                fBottomLine = hPageLine.Height.ConvertUnit(UnitTypeEnum.Mm)
            Catch ex As Exception

            End Try

            ' The caller only builds a footer when FooterText is non-empty, so footerHeight ends
            ' up as 25 whenever this method runs.
            If Not String.IsNullOrEmpty(mvarPageSettingsExtended.FooterText) Then
                footerHeight = 25
            End If

            PageLayouts.Default.PageFooter = hwrapStaff

        End Sub

        ''' <summary>
        ''' The first page keeps the default page settings but gets its own header and footer. The
        ''' header is only the logo, or Nothing when CompanyLogo is empty, and the footer is an
        ''' empty RenderText, so neither the rule nor the footer text appears there.
        ''' </summary>
        Private Sub SetFirstPageHeaderAndFooter()
            Dim hImage As Bitmap
            Dim hCompanyLogo As RenderImage = Nothing
            Dim hImageAlignment As ImageAlign

            If Not String.IsNullOrEmpty(mvarPageSettingsExtended.CompanyLogo) Then
                hImage = New Bitmap(mvarPageSettingsExtended.CompanyLogo)
                hImageAlignment = New ImageAlign(mvarPageSettingsExtended.CompanyLogoAlignment, ImageAlignVertEnum.Center, False, False, True, False, False)
                hCompanyLogo = New RenderImage(hImage, hImageAlignment)
                hCompanyLogo.Width = "parent.width"
            End If

            ' Cloning keeps the first-page changes below from altering the default layout used by
            ' all later pages.
            PageLayouts.FirstPage = PageLayouts.Default.Clone
            PageLayouts.FirstPage.PageHeader = hCompanyLogo
            PageLayouts.FirstPage.PageFooter = New RenderText()

        End Sub

        ''' <summary>
        ''' Renders the title only while the document is generating and when ShowTitlePage is on.
        ''' The title is drawn directly at the left margin and half the parent height, centred
        ''' across the parent width, in 18-point type. NewPage then pushes the following content
        ''' onto page two, which uses the default layout.
        ''' </summary>
        Public Sub GenerateTitlePage(ByVal pageTitle As String)

            If mvarPageSettingsExtended.ShowTitlePage And Me.IsGenerating Then
                Dim hTitleFont As New Font(MyBase.Style.Font.FontFamily, 18, FontStyle.Regular, MyBase.Style.Font.Unit)
                Me.RenderDirectText(Me.PageLayouts.Default.PageSettings.LeftMargin, "parent.height / 2", pageTitle, "parent.width", hTitleFont, Color.Black, AlignHorzEnum.Center)

                MyBase.NewPage()
            End If

        End Sub
#End Region


#Region " * Constructor/Destructor * "

        Public Sub New()
            MyBase.New()

            ' Set before any content is added; the sizes below that are given as bare numbers are
            ' interpreted by C1PrintDocument in its DefaultUnit.
            MyBase.DefaultUnit = UnitTypeEnum.Inch
            'set the default cell style of the table
            Me.mn_HdrStyle = CellStyleEnum.hsOriginal
            Me.mn_DataStyle = CellStyleEnum.hsOriginal
            mn_ColumnBehaviour = ColumnBehaviourEnum.cbMaintaintSize

            'specifies if the column header shuld be repeated on every page
            'which it contains columns that are splitted
            mb_ColumnHeaderEachPage = False
            mb_RowHeaderEachPage = False

            'set the contarint
            MyBase.AllowNonReflowableDocs = True

            ' The settings object exists from construction on, so
            ' AdaptPageLayoutToExtendedPageSettings can read it without a null check.
            mvarPageSettingsExtended = New QueryContextPageSettings()

        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Me.mvarQueryTableResult IsNot Nothing Then
                Me.mvarQueryStaticResult = Nothing
            End If
            ' The body's render objects are removed before the base class releases the document.
            Me.Body.Children.Clear()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Read-only: callers adjust the returned object, and the changes take effect at the next
        ''' generation through the DocumentStarting handler.
        ''' </summary>
        Public ReadOnly Property PageSettingsExtended() As QueryContextPageSettings
            Get
                Return Me.mvarPageSettingsExtended
            End Get
        End Property


#End Region

#Region " * Properties * "

        Public Property HeaderStyle() As CellStyleEnum
            Get
                Return Me.mn_HdrStyle
            End Get
            Set(ByVal value As CellStyleEnum)
                Me.mn_HdrStyle = value
            End Set
        End Property

        Public Property HeaderBackColor() As Color
            Get
                Return Me.mo_HdrBackColor
            End Get
            Set(ByVal value As Color)
                Me.mo_HdrBackColor = value
            End Set
        End Property

        Public Property HeaderForeColor() As Color
            Get
                Return Me.mo_HdrForeColor
            End Get
            Set(ByVal value As Color)
                Me.mo_HdrForeColor = value
            End Set
        End Property

        Public Property DataStyle() As CellStyleEnum
            Get
                Return Me.mn_DataStyle
            End Get
            Set(ByVal value As CellStyleEnum)
                Me.mn_DataStyle = value
            End Set
        End Property

        Public Property DataBackColor() As Color
            Get
                Return Me.mo_DataBackColor
            End Get
            Set(ByVal value As Color)
                Me.mo_DataBackColor = value
            End Set
        End Property

        Public Property DataForeColor() As Color
            Get
                Return Me.mo_DataForeColor
            End Get
            Set(ByVal value As Color)
                Me.mo_DataForeColor = value
            End Set
        End Property

        Public Property ColumnBehaviour() As ColumnBehaviourEnum
            Get
                Return Me.mn_ColumnBehaviour
            End Get
            Set(ByVal value As ColumnBehaviourEnum)
                Me.mn_ColumnBehaviour = value
            End Set
        End Property

        Public Property ColumnHeaderEachPage() As Boolean
            Get
                Return Me.mb_ColumnHeaderEachPage
            End Get
            Set(value As Boolean)
                Me.mb_ColumnHeaderEachPage = value
            End Set
        End Property

        Public Property RowHeaderEachPage() As Boolean
            Get
                Return Me.mb_RowHeaderEachPage
            End Get
            Set(value As Boolean)
                Me.mb_RowHeaderEachPage = value
            End Set
        End Property

        ''' <summary>
        ''' Set by the caller before InsertC1FlexGrid; ReprocessMergingOfHeaders reads its
        ''' FixedRowCount and FixedColumnCount.
        ''' </summary>
        Public Property QueryTableResult() As QueryContext.QueryTableResult
            Get
                Return Me.mvarQueryTableResult
            End Get
            Set(value As QueryContext.QueryTableResult)
                Me.mvarQueryTableResult = value
            End Set
        End Property

        ''' <summary>
        ''' Consulted for the fixed counts only when QueryTableResult is Nothing.
        ''' </summary>
        Public Property QueryStaticResult() As QueryContext.QueryStaticResult
            Get
                Return Me.mvarQueryStaticResult
            End Get
            Set(value As QueryContext.QueryStaticResult)
                Me.mvarQueryStaticResult = value
            End Set
        End Property


#End Region

#Region " * Methods * "


        ''' <summary>
        ''' Writes a dashboard outline as block text. It gives the bold dashboard name, then each
        ''' group flush left and each panel indented by 50. With MyIncludeIndex, groups are numbered
        ''' "n." and panels "n.m."; for example, the second panel of the third group prints "3.2.
        ''' Name". Comments, when given, follow under a bold "Comments" heading. The document's left
        ''' spacing is saved first and restored at the end, because the loops overwrite it.
        ''' </summary>
        Public Sub InsertQueryDashBoardInfo(ByVal MyDashboard As Solutions.QueryDashBoard, ByVal MyIncludeIndex As Boolean, Optional ByVal MyComments As String = "")
            Dim hLeftMargin As Unit
            Dim DSGRow As Solutions.QueryDashBoardGroup
            Dim DSPRow As Solutions.QueryDashBoardPanel
            Dim DSGCnt As Integer = 1
            Dim DSPCnt As Integer
            Dim hStyle As Style

            hStyle = MyBase.Style
            hStyle.Font = New Font(hStyle.Font.FontFamily, 10, FontStyle.Bold)
            hLeftMargin = MyBase.Style.Spacing.Left
            Me.RenderBlockText(MyDashboard.ItemName, hStyle)


            For Each DSGRow In MyDashboard.QueryDashBoardGroups
                Me.Style.Spacing.Left = 0
                Me.RenderBlockText(" ")
                If MyIncludeIndex Then
                    Me.RenderBlockText(DSGCnt.ToString + ". " + DSGRow.ItemName)
                Else
                    Me.RenderBlockText(DSGRow.ItemName)
                End If
                Me.RenderBlockText(" ")
                ' Panel numbering restarts at 1 in every group, while DSGCnt keeps counting across
                ' groups.
                DSPCnt = 1
                For Each DSPRow In DSGRow.QueryDashBoardPanels
                    ' The indent is set again for each panel because each group resets it to 0.
                    Me.Style.Spacing.Left = 50
                    If MyIncludeIndex Then
                        Me.RenderBlockText(DSGCnt.ToString + "." + DSPCnt.ToString + ". " + DSPRow.ItemName)
                    Else
                        Me.RenderBlockText(DSPRow.ItemName)

                    End If
                    DSPCnt = DSPCnt + 1
                Next
                DSGCnt = DSGCnt + 1
            Next

            ' An empty MyComments skips the whole comments block, including its blank spacer
            ' lines.
            If MyComments <> "" Then
                hStyle = MyBase.Style
                hStyle.Font = New Font(hStyle.Font.FontFamily, 10, FontStyle.Bold)
                hStyle.Spacing.Left = 0
                Me.RenderBlockText(" ")
                Me.RenderBlockText(" ")
                Me.RenderBlockText("Comments", hStyle)
                Me.RenderBlockText(" ")
                Me.RenderBlockText(MyComments, hStyle)
            End If
            ' Restores the left spacing saved before the loops, so later content is not left
            ' indented by 0 or 50.
            Me.Style.Spacing.Left = hLeftMargin

        End Sub

        ''' <summary>
        ''' Same outline layout and numbering as InsertQueryDashBoardInfo, walking static report
        ''' groups and their panels instead of dashboard groups.
        ''' </summary>
        Public Sub InsertQueryStaticReportInfo(ByVal MyStaticReport As Solutions.QueryStaticReport, ByVal MyIncludeIndex As Boolean, Optional ByVal MyComments As String = "")
            Dim hLeftMargin As Unit
            Dim DSGRow As Solutions.QueryStaticReportGroup
            Dim DSPRow As Solutions.QueryStaticReportPanel
            Dim DSGCnt As Integer = 1
            Dim DSPCnt As Integer
            Dim hStyle As Style

            hStyle = MyBase.Style
            hStyle.Font = New Font(hStyle.Font.FontFamily, 10, FontStyle.Bold)
            hLeftMargin = MyBase.Style.Spacing.Left
            Me.RenderBlockText(MyStaticReport.ItemName, hStyle)


            For Each DSGRow In MyStaticReport.QueryStaticReportGroups
                Me.Style.Spacing.Left = 0
                Me.RenderBlockText(" ")
                If MyIncludeIndex Then
                    Me.RenderBlockText(DSGCnt.ToString + ". " + DSGRow.ItemName)
                Else
                    Me.RenderBlockText(DSGRow.ItemName)
                End If
                Me.RenderBlockText(" ")
                DSPCnt = 1
                For Each DSPRow In DSGRow.QueryStaticReportPanels
                    Me.Style.Spacing.Left = 50
                    If MyIncludeIndex Then
                        Me.RenderBlockText(DSGCnt.ToString + "." + DSPCnt.ToString + ". " + DSPRow.ItemName)
                    Else
                        Me.RenderBlockText(DSPRow.ItemName)

                    End If
                    DSPCnt = DSPCnt + 1
                Next
                DSGCnt = DSGCnt + 1
            Next

            If MyComments <> "" Then
                hStyle = MyBase.Style
                hStyle.Font = New Font(hStyle.Font.FontFamily, 10, FontStyle.Bold)
                hStyle.Spacing.Left = 0
                Me.RenderBlockText(" ")
                Me.RenderBlockText(" ")
                Me.RenderBlockText("Comments", hStyle)
                Me.RenderBlockText(" ")
                Me.RenderBlockText(MyComments, hStyle)
            End If
            Me.Style.Spacing.Left = hLeftMargin

        End Sub

        ' dimension and measures of the table result
        Public Sub InsertQueryTableResultInfo(ByVal MyQueryTableResult As QueryContext.QueryTableResult, Optional ByVal MyComments As String = "")
            ' Renders a two-column label/value table describing a query result. Rows 0 to 2 hold
            ' server, database and cube. Then come optional rows for column dimensions, row
            ' dimensions, measures, filter and comments. Ten rows are inserted up front and at
            ' most eight are filled (indexes 0 to 7). The row dimensions always use index 4, so
            ' index 3 stays blank when there are no column dimensions.
            Dim DFMS As Strings.CPStrings
            Dim DIMCaption As String = ""
            Dim IDX As Integer = 0

            Dim hFont As Style = MyBase.Style
            ' A fresh RenderText supplies a standalone Style that takes the document style's
            ' non-inherited settings, and then a bold 10-point font for the label cells.
            Dim hFontSubTitle As Style = (New RenderText()).Style
            hFontSubTitle.AssignNonInheritedFrom(hFont)
            hFontSubTitle.Font = New Font(hFont.Font.FontFamily, 10, FontStyle.Bold)

            Dim t As New RenderTable(Me)
            t.Style.AssignNonInheritedFrom(hFont)
            t.CellStyle.AssignNonInheritedFrom(hFont)

            ' The label column is 100 wide and the value column takes the rest of the page width;
            ' for example, a page width value of 850 leaves 750 for the values.
            t.Cols.Insert(0, 2)
            t.Cols(0).Width = 100
            t.Cols(1).Width = PageLayout.PageSettings.Width.Value - t.Cols(0).Width.Value
            t.Rows.Insert(0, 10)
            t.Cells(0, 0).Text = "Server : "
            t.Cells(0, 0).Style.AssignNonInheritedFrom(hFontSubTitle)
            ' Instance and network names are joined with no separator.
            t.Cells(0, 1).Text = MyQueryTableResult.SelectedCube.Server.InstanceName + MyQueryTableResult.SelectedCube.Server.NetworkName
            t.Cells(1, 0).Text = "Database : "
            t.Cells(1, 0).Style.AssignNonInheritedFrom(hFontSubTitle)
            t.Cells(1, 1).Text = MyQueryTableResult.SelectedCube.Database.Name
            t.Cells(2, 0).Text = "Cube : "
            t.Cells(2, 0).Style.AssignNonInheritedFrom(hFontSubTitle)
            t.Cells(2, 1).Text = MyQueryTableResult.SelectedCube.Name

            Dim i As Integer = 3

            'GET ROWS AND COLUMS

            'DIMS ON COLUMNS

            DFMS = New Strings.CPStrings
            ' Fills DFMS with the captions of the dimensions placed on columns.
            MyQueryTableResult.ExtractColumnDimensionCaptions(DFMS, False)

            If Not DFMS Is Nothing AndAlso DFMS.Count > 0 Then
                DIMCaption = ""
                For IDX = 0 To DFMS.Count - 1
                    ' Captions are joined with a comma and a line break, so each one gets its own
                    ' line in the cell; for example, Time and Product give "Time, " CRLF
                    ' "Product".
                    If DIMCaption <> "" Then DIMCaption = DIMCaption + ", " + vbCrLf
                    DIMCaption = DIMCaption + DFMS(IDX)
                Next

                t.Cells(i, 0).Text = "Columns : "
                t.Cells(i, 0).Style.AssignNonInheritedFrom(hFontSubTitle)
                t.Cells(i, 1).Text = DIMCaption

                ' Emptied so the same collection can be refilled with the row captions.
                DFMS.Clear()
            End If

            'DIMS ON ROWS

            MyQueryTableResult.ExtractRowDimensionCaptions(DFMS, False)

            If Not DFMS Is Nothing AndAlso DFMS.Count > 0 Then

                ' The row entry is always placed one past index 3, whether or not a column entry
                ' was written.
                i += 1

                DIMCaption = ""

                For IDX = 0 To DFMS.Count - 1
                    If DIMCaption <> "" Then DIMCaption = DIMCaption + ", " + vbCrLf
                    DIMCaption = DIMCaption + DFMS(IDX)
                Next

                t.Cells(i, 0).Text = "Rows : "
                t.Cells(i, 0).Style.AssignNonInheritedFrom(hFontSubTitle)
                t.Cells(i, 1).Text = DIMCaption

                DFMS.Clear()
            End If

            ' GET THE MEASURES

            DIMCaption = ""

            If MyQueryTableResult.QueryMeasures IsNot Nothing AndAlso MyQueryTableResult.QueryMeasures.Count > 0 Then

                For IDX = 0 To MyQueryTableResult.QueryMeasures.Count - 1
                    ' Measures are joined with a comma only, so they stay on one wrapped line,
                    ' unlike the dimension lists.
                    If DIMCaption <> "" Then DIMCaption = DIMCaption + ", "
                    DIMCaption = DIMCaption + MyQueryTableResult.QueryMeasures(IDX).MeasureCaption
                Next

                ' Guards against measures whose captions are all empty, which would otherwise
                ' produce a blank Measures row.
                If DIMCaption <> "" Then
                    i = i + 1
                    t.Cells(i, 0).Text = "Measures : "
                    t.Cells(i, 0).Style.AssignNonInheritedFrom(hFontSubTitle)
                    t.Cells(i, 1).Text = DIMCaption
                End If

            End If

            DIMCaption = ""

            ' The filter row appears only when the filter collection produces a non-empty print
            ' caption.
            DIMCaption = MyQueryTableResult.QueryTableFilters.GetPrintCaption(True)

            If DIMCaption <> "" Then
                i = i + 1
                t.Cells(i, 0).Text = "Filter : "
                t.Cells(i, 0).Style.AssignNonInheritedFrom(hFontSubTitle)
                t.Cells(i, 1).Text = DIMCaption
            End If

            If MyComments <> "" Then
                i = i + 1
                t.Cells(i, 0).Text = "Comments : "
                t.Cells(i, 0).Style.AssignNonInheritedFrom(hFontSubTitle)
                t.Cells(i, 1).Text = MyComments
            End If

            ' The whole table is added to the document as a single block after all of its rows are
            ' filled.
            Me.RenderBlock(t)

        End Sub

        ''' <summary>
        ''' Renders the same kind of label/value table for one static report panel, using the
        ''' server, database and cube names the panel stores. The Columns, Rows and Filter rows
        ''' (indexes 3 to 5) are always written, even when empty, and the Filter value is always
        ''' blank. Comments go into index 6 only when given.
        ''' </summary>
        Public Sub InsertQueryStaticResultPanelInfo(ByVal MyQueryStaticReportPanel As Solutions.QueryStaticReportPanel, Optional ByVal MyComments As String = "")

            Dim hCol As Solutions.QueryStaticReportHierarchy
            Dim hFontArea As Style = MyBase.Style
            Dim hCoors As New Collection
            Dim hierarchyNames As String
            Dim Item As Integer = 3
            Dim hFont As Style = (New RenderText()).Style
            hFont.AssignNonInheritedFrom(hFontArea)
            hFont.Font = New Font(MyBase.Style.Font.FontFamily, 10, FontStyle.Bold)

            Dim t As New RenderTable(Me)
            ' The table style takes the document style before the white zero-width borders are
            ' set; CellStyle copies afterwards, so only the cells take those borders.
            t.Style.AssignNonInheritedFrom(hFontArea)
            hFontArea.Borders.All = New LineDef(0, Color.White)
            t.CellStyle.AssignNonInheritedFrom(hFontArea)

            t.Cols.Insert(0, 2)
            t.Cols(0).Width = 100
            ' The value column gets the page width minus the 100-wide label column, as in
            ' InsertQueryTableResultInfo.
            t.Cols(1).Size = PageLayout.PageSettings.Width.Value - t.Cols(0).Width.Value
            t.Rows.Insert(0, 10)
            t.Cells(0, 0).Text = "Server : "
            t.Cells(0, 0).Style.AssignNonInheritedFrom(hFont)
            t.Cells(0, 1).Text = MyQueryStaticReportPanel.ServerName
            t.Cells(1, 0).Text = "Database : "
            t.Cells(1, 0).Style.AssignNonInheritedFrom(hFont)
            t.Cells(1, 1).Text = MyQueryStaticReportPanel.DatabaseName
            t.Cells(2, 0).Text = "Cube : "
            t.Cells(2, 0).Style.AssignNonInheritedFrom(hFont)
            t.Cells(2, 1).Text = MyQueryStaticReportPanel.CubeName

            hierarchyNames = ""
            For Each hCol In MyQueryStaticReportPanel.GetColumnHeirarchies(False)
                If hierarchyNames.Length > 0 Then hierarchyNames += ", "
                ' A column hierarchy prints as "Dimension.Hierarchy" only when its unique name
                ' differs from its dimension's; otherwise the dimension name alone is printed. Row
                ' hierarchies always print both parts.
                If hCol.DimensionUniqueName <> hCol.HierarchyUniqueName Then
                    hierarchyNames += hCol.DimensionName & "." & hCol.HierarchyName
                Else
                    hierarchyNames += hCol.DimensionName
                End If
            Next

            t.Cells(Item, 0).Text = "Columns : "
            t.Cells(Item, 0).Style.AssignNonInheritedFrom(hFont)
            t.Cells(Item, 1).Text = hierarchyNames

            hierarchyNames = ""
            For Each hCol In MyQueryStaticReportPanel.GetRowHeirarchies(False)
                If hierarchyNames.Length > 0 Then hierarchyNames += ", "
                hierarchyNames += hCol.DimensionName & "." & hCol.HierarchyName
            Next

            Item = Item + 1
            t.Cells(Item, 0).Text = "Rows : "
            t.Cells(Item, 0).Style.AssignNonInheritedFrom(hFont)
            t.Cells(Item, 1).Text = hierarchyNames

            hierarchyNames = ""
            hCoors.Clear()


            Item = Item + 1
            t.Cells(Item, 0).Text = "Filter : "
            t.Cells(Item, 0).Style.AssignNonInheritedFrom(hFont)
            t.Cells(Item, 1).Text = ""


            If Not MyComments = "" Then
                Item = Item + 1
                t.Cells(Item, 0).Text = "Comments : "
                t.Cells(Item, 0).Style.AssignNonInheritedFrom(hFont)
                t.Cells(Item, 1).Text = MyComments
            End If

            Me.RenderBlock(t)
        End Sub

        ''' <summary>
        ''' Maps axis indexes 0 to 4 to the names Columns, Rows, Pages, Sections and Chapters. Any
        ''' other index, negative ones included, makes the array access throw, and the catch returns
        ''' "Axis" plus the number; for example, 2 gives "Pages" and 7 gives "Axis7".
        ''' </summary>
        Private Function GetAxisName(ByVal MyAxis As Integer) As String


            Try
                Return Split("Columns|Rows|Pages|Sections|Chapters", "|")(MyAxis)
            Catch ex As Exception
                Return "Axis" & MyAxis
            End Try
        End Function
        ''' <summary>
        ''' Renders the grid into the document. For owner drawn result grids the mini graphs
        ''' are drawn into their cells first.
        ''' </summary>
        ''' <param name="MyGridControl"></param>
        ''' <remarks></remarks>
        Public Sub InsertC1FlexGrid(ByVal MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Dim hPrintGrid As C1FlexGridPrintable

            Dim hCurCol As Integer
            Dim HRC As CellRange
            Dim hRenderC1Printable As New C1.C1Preview.RenderC1Printable()

            Dim ResultsTable As CubePlayerResultsTableSource = Nothing
            Dim StaticResultsTable As CubePlayerStaticReportTableSource = Nothing
            ' Mini graphs need work only for owner-drawn grids whose parent is one of the two
            ' table source types. Each renderer is anchored at its first coordinate, given by row
            ' and column name, and the merged range there gives the area to draw into.
            If MyGridControl.DrawMode = DrawModeEnum.OwnerDraw Then

                If TypeOf MyGridControl.Parent Is CubePlayerResultsTableSource Then

                    ResultsTable = DirectCast(MyGridControl.Parent, CubePlayerResultsTableSource)

                    For Each MGRend As MiniGraph.IGraphRenderer In ResultsTable.MiniGraph.Renderers

                        Dim hCurRow As Integer = MGRend.Configuration.Coordinates(0).Row
                        hCurCol = MyGridControl.Cols(MGRend.Configuration.Coordinates(0).ColName).Index
                        HRC = MyGridControl.GetMergedRange(hCurRow, hCurCol)

                        If MGRend IsNot Nothing Then
                            ' Renderers configured as None have no image and are skipped.
                            If MGRend.Configuration.MiniGraphType = MiniGraph.MiniGraphType.None Then
                                Continue For
                            End If
                            ' With no cached image, the widths of the merged range's columns and
                            ' the heights of its rows are summed. For example, columns 60 and 40
                            ' wide and one 20-high row give a 100 by 20 rectangle. The renderer
                            ' then draws into a bitmap of that size.
                            If MGRend.BufferedImage Is Nothing Then
                                Dim hH As Integer = 0
                                Dim hW As Integer = 0
                                Dim hCurFColidx As Integer
                                Dim hCurFRowIx As Integer

                                For hCurFColidx = HRC.LeftCol To HRC.RightCol
                                    hW = hW + MyGridControl.Cols(hCurFColidx).Width
                                Next
                                For hCurFRowIx = HRC.TopRow To HRC.BottomRow
                                    hH = hH + MyGridControl.Rows(hCurFRowIx).Height
                                Next
                                Dim MyRect As Rectangle = New Rectangle(0, 0, hW, hH)
                                Dim bm As Bitmap = New Bitmap(hW, hH)
                                Dim newg As Graphics = Graphics.FromImage(bm)
                                MGRend.Render(newg, MyRect)
                                newg.Dispose()
                                bm.Dispose()
                            End If
                            ' The renderer's BufferedImage is attached to the anchor cell, so the
                            ' mini graph can appear in the printed copy of the grid.
                            MyGridControl.SetCellImage(hCurRow, hCurCol, MGRend.BufferedImage)
                        End If

                    Next
                ElseIf TypeOf MyGridControl.Parent Is CubePlayerStaticReportTableSource Then
                    ' Same mini graph preparation for grids hosted by a static report table
                    ' source.
                    StaticResultsTable = DirectCast(MyGridControl.Parent, CubePlayerStaticReportTableSource)

                    For Each MGRend As MiniGraph.IGraphRenderer In StaticResultsTable.MiniGraph.Renderers

                        Dim hCurRow As Integer = MGRend.Configuration.Coordinates(0).Row
                        hCurCol = MyGridControl.Cols(MGRend.Configuration.Coordinates(0).ColName).Index
                        HRC = MyGridControl.GetMergedRange(hCurRow, hCurCol)

                        If MGRend IsNot Nothing Then
                            If MGRend.Configuration.MiniGraphType = MiniGraph.MiniGraphType.None Then

                                Continue For

                            End If
                            If MGRend.BufferedImage Is Nothing Then
                                Dim hH As Integer = 0
                                Dim hW As Integer = 0
                                Dim hCurFColidx As Integer
                                Dim hCurFRowIx As Integer

                                For hCurFColidx = HRC.LeftCol To HRC.RightCol
                                    hW = hW + MyGridControl.Cols(hCurFColidx).Width
                                Next
                                For hCurFRowIx = HRC.TopRow To HRC.BottomRow
                                    hH = hH + MyGridControl.Rows(hCurFRowIx).Height
                                Next
                                Dim MyRect As Rectangle = New Rectangle(0, 0, hW, hH)
                                Dim bm As Bitmap = New Bitmap(hW, hH)
                                Dim newg As Graphics = Graphics.FromImage(bm)
                                MGRend.Render(newg, MyRect)
                                newg.Dispose()
                                bm.Dispose()
                            End If
                            MyGridControl.SetCellImage(hCurRow, hCurCol, MGRend.BufferedImage)
                        End If
                    Next

                End If
            End If


            ' The printable wrapper holds the grid for rendering; its PrintInfo settings below
            ' apply to this printout only.
            hPrintGrid = New C1FlexGridPrintable(MyGridControl)


            'set properties that should be persistent
            hPrintGrid.PrintInfo.RepeatFixedCols = False
            ' Fixed rows and columns are not repeated on continuation pages; the header merging
            ' below works on the pages as rendered.
            hPrintGrid.PrintInfo.RepeatFixedRows = False
            hPrintGrid.PrintInfo.ShowProgressForm = True
            hPrintGrid.PrintInfo.FillAreaWidth = FillEmptyEnum.ExtendAll
            hPrintGrid.PrintInfo.WrapText = WrapTextEnum.Wrap
            ' Page breaks are allowed between both rows and columns, and text wraps within cells,
            ' so wide and long grids split across pages.
            hPrintGrid.PrintInfo.PageBreak = PageBreaksEnum.OnRowsAndColumns
            hPrintGrid.Styles.Normal.Border.Style = BorderStyleEnum.None


            hRenderC1Printable.Object = hPrintGrid
            ' Borders are repeated at split edges, and the grid splits horizontally and vertically
            ' only when it does not fit; GenerateTemporaryDocument uses the same settings so that
            ' its pages match this layout.
            hRenderC1Printable.RepeatBordersHorz = True
            hRenderC1Printable.RepeatBordersVert = True
            hRenderC1Printable.SplitHorzBehavior = SplitBehaviorEnum.SplitIfNeeded
            hRenderC1Printable.SplitVertBehavior = SplitBehaviorEnum.SplitIfNeeded
            hRenderC1Printable.Width = "auto"

            ' This condition holds for every grid, so header merges are always recomputed before
            ' rendering.
            If ResultsTable Is Nothing Or True Then
                ReprocessMergingOfHeaders(hPrintGrid)
            End If

            ' For results-table grids, each renderer's image goes onto the matching merged range
            ' of the printable grid, and that range's background is set to white.
            If Not ResultsTable Is Nothing Then

                For Each MGRend As MiniGraph.IGraphRenderer In ResultsTable.MiniGraph.Renderers

                    If Not MGRend Is Nothing Then

                        Dim hCurRow As Integer = MGRend.Configuration.Coordinates(0).Row
                        hCurCol = hPrintGrid.Cols(MGRend.Configuration.Coordinates(0).ColName).Index
                        If MGRend.Configuration.MiniGraphType <> MiniGraph.MiniGraphType.None Then
                            HRC = hPrintGrid.GetMergedRange(hCurRow, hCurCol)
                            HRC.Image = MGRend.BufferedImage

                            If Not HRC.Style Is Nothing Then
                                HRC.Style.BackColor = Color.White
                            End If
                        Else
                            If MGRend.Configuration.MergeColumns Or MGRend.Configuration.MergeRows Then

                            End If


                        End If


                    End If
                Next
                ' remove prewiously made invisible row batches.
                Try
                    ' Only when there are no mini graph renderers: hidden rows are deleted from
                    ' the printable grid, walking from the last row to the first so each removal
                    ' leaves the rows still to be checked at their indexes. Any exception here is
                    ' swallowed.
                    If ResultsTable.MiniGraph.Renderers.Count < 1 Then
                        For hCurRow As Integer = hPrintGrid.Rows.Count - 1 To 0 Step -1
                            If hPrintGrid.Rows(hCurRow).Visible = False Then

                                hPrintGrid.Rows.Remove(hCurRow)

                            End If

                        Next

                    End If
                Catch ex As Exception
                End Try

            End If

            ' The grid is laid out as one block; afterwards the render object's children are
            ' cleared and a garbage collection is forced.
            Me.RenderBlock(hRenderC1Printable)
            hRenderC1Printable.Children.Clear()
            hRenderC1Printable.Document.Body.Children.Clear()
            hRenderC1Printable = Nothing
            GC.Collect()

        End Sub

        ''' <summary>
        ''' This method recalculates the merging of header cells on the flexgrid.
        ''' Because the flexgrid's print method uses the renderer of the printdocument with no merge support, 
        ''' the flexgrid must render invisible and it causes overlapping merges. This method calculates the real merges.
        ''' </summary>
        ''' <param name="printableGrid"></param>
        ''' <remarks></remarks>
        Private Sub ReprocessMergingOfHeaders(ByRef printableGrid As C1FlexGridPrintable)
            ' Merging happens in a fixed order. First a temporary document is rendered with
            ' merging off. Then the fixed counts are read, the table cells on each page are
            ' counted, and columns per page are derived and fixed-row merges added. Finally rows
            ' per page are derived and fixed-column merges added. Each merge step needs the
            ' per-page counts computed just before it.
            Dim numberOfColumnsOnPages As List(Of Integer) = New List(Of Integer)
            Dim numberOfRowsOnPages As List(Of Integer) = New List(Of Integer)
            'generete a temporary document that contains the table rendering of the flexgrid

            Dim documentWithRenderedTable As C1.C1Preview.C1PrintDocument = Me.GenerateTemporaryDocument(printableGrid)


            ' Switched to Custom after the temporary document, which set None, so that only the
            ' merged ranges added below take effect.
            printableGrid.AllowMerging = AllowMergingEnum.Custom
            'cntroll representing the check of QueryTableResult and QuerystaticResult
            If Me.QueryTableResult IsNot Nothing Then
                Me.FixedRowsCount = Me.QueryTableResult.FixedRowCount
                Me.FixedColsCount = Me.QueryTableResult.FixedColumnCount
            ElseIf Me.QueryStaticResult IsNot Nothing Then
                Me.FixedRowsCount = Me.QueryStaticResult.FixedRowCount
                Me.FixedColsCount = Me.QueryStaticResult.FixedColumnCount
            End If
            ' One entry per page of the temporary document, in page index order.
            Dim numberOfCellsOnEachPage As List(Of Integer) = Me.GetNumberOfRenderTableCellsOnEachPage(documentWithRenderedTable)
            ' calculating the column distribution on pages vertical axis in team player
            Me.CalculateNumberOfColumnsOnPages(numberOfColumnsOnPages, printableGrid, documentWithRenderedTable, numberOfCellsOnEachPage)
            Me.MergeFixedRowRangesWithinPages(numberOfColumnsOnPages, printableGrid)
            'calculating the row distribution on pages horizontal axis in team player
            Me.CalculateNumberOfRowsOnPages(numberOfRowsOnPages, printableGrid, documentWithRenderedTable, numberOfCellsOnEachPage)
            Me.MergeFixedColumnRangesWithinPages(numberOfRowsOnPages, printableGrid)
            'dispose used variables
            documentWithRenderedTable.Body.Children.Clear()
            documentWithRenderedTable.Dispose()
            documentWithRenderedTable = Nothing
            GC.Collect()

        End Sub

        ''' <summary>
        ''' This method calculates the ranges that span across columns and merges the cells between 
        ''' the starting and ending columns in each fixed row
        ''' </summary>
        ''' <param name="columnNumberPerPages"></param>
        ''' <param name="printableGrid"></param>
        ''' <remarks></remarks>
        Private Sub MergeFixedRowRangesWithinPages(ByRef columnNumberPerPages As List(Of Integer), ByRef printableGrid As C1FlexGridPrintable)
            ' For each visible fixed row, walks the pages left to right. MergeRowRangesOnOnePage
            ' moves startingColumn forward by reference, so each page picks up where the previous
            ' one stopped. For example, per-page counts [4, 3] cover columns 0 to 3 and then 4 to
            ' 6. startingColumn is reset to 0 before the next row.
            Dim i, p, startingColumn As Integer
            i = 0
            p = 0
            startingColumn = 0
            For i = 0 To Me.FixedRowsCount - 1
                ' Hidden fixed rows get no merged ranges at all.
                If printableGrid.Rows(i).Visible = False Then
                    Continue For
                End If
                For p = 0 To columnNumberPerPages.Count - 1
                    Me.MergeRowRangesOnOnePage(startingColumn, columnNumberPerPages(p), i, printableGrid)
                Next
                'reset starting column index at the beginning of a new row
                startingColumn = 0
            Next
        End Sub

        ''' <summary>
        ''' This function calculates if the cells values are equal to merge them
        ''' </summary>
        ''' <param name="startingColumnIndex"></param>
        ''' <param name="numberOfColumnsOnPage"></param>
        ''' <param name="rowIndex"></param>
        ''' <param name="printableGrid"></param>
        ''' <remarks></remarks>
        Private Sub MergeRowRangesOnOnePage(ByRef startingColumnIndex As Integer, ByVal numberOfColumnsOnPage As Integer, ByVal rowIndex As Integer,
                                            ByRef printableGrid As C1FlexGridPrintable)
            ' Groups adjacent cells of one row that have equal text, limited to the columns of one
            ' page. Only visible columns of non-zero width count toward numberOfColumnsOnPage;
            ' hidden ones are stepped over without using up the page's quota. For example, A, A, B
            ' yields ranges covering columns 0 to 1 and column 2. The last open range is added
            ' after the loop, so no range runs into the next page.
            Dim hcurCol As Integer = startingColumnIndex
            Dim previousRowCellValue As String = String.Empty
            Dim currentRowCellValue As String = String.Empty
            ' Placeholder range at cell 0,0; if the loop adds nothing (zero quota, or the start is
            ' past the last column), this single cell is the range added at the end.
            Dim mergedRange As CellRange = printableGrid.GetCellRange(0, 0)
            Dim i As Integer = 0
            While i < numberOfColumnsOnPage
                ' Each skip step can move hcurCol past the last column, so the bound is checked
                ' again before every access.
                If hcurCol > printableGrid.Cols.Count - 1 Then
                    'exit out of loop in case there are less columns than they are expected
                    Exit While
                End If
                If Not printableGrid.Cols(hcurCol).Visible Then
                    hcurCol = hcurCol + 1
                    Continue While
                End If
                If hcurCol > printableGrid.Cols.Count - 1 Then
                    'exit out of loop in case there are less columns than they are expected
                    Exit While
                End If
                If printableGrid.Cols(hcurCol).Width = 0 Then
                    hcurCol = hcurCol + 1
                    Continue While
                End If

                If hcurCol > printableGrid.Cols.Count - 1 Then
                    'exit out of loop in case there are less columns than they are expected
                    Exit While
                End If
                If i = 0 Then
                    ' The cell text via CStr starts the first range on the page; VB string
                    ' equality treats Nothing and an empty string as equal.
                    previousRowCellValue = CStr(printableGrid(rowIndex, hcurCol))
                    mergedRange = printableGrid.GetCellRange(rowIndex, hcurCol, rowIndex, hcurCol)
                Else
                    currentRowCellValue = CStr(printableGrid(rowIndex, hcurCol))
                    If (previousRowCellValue = currentRowCellValue) Then
                        ' Extending c2 lets a range span the hidden or zero-width columns skipped
                        ' between two equal cells.
                        mergedRange.c2 = hcurCol
                    Else
                        ' A change in text closes the current range and starts a new single-cell
                        ' range at this column.
                        printableGrid.MergedRanges.Add(mergedRange)
                        mergedRange = printableGrid.GetCellRange(rowIndex, hcurCol, rowIndex, hcurCol)
                    End If
                    previousRowCellValue = currentRowCellValue
                End If

                i = i + 1
                hcurCol = hcurCol + 1
            End While


            printableGrid.MergedRanges.Add(mergedRange)
            ' Handed back by reference, so the next page's walk starts just after this page's
            ' columns.
            startingColumnIndex = hcurCol
        End Sub

        ''' <summary>
        ''' This method calculates the column values for each page
        ''' </summary>
        ''' <param name="columnNumberPerPages"></param>
        ''' <param name="printableGrid"></param>
        ''' <param name="documentWithRenderedTable"></param>
        ''' <param name="numberOfCellsOnEachPage"></param>
        ''' <remarks></remarks>
        Private Sub CalculateNumberOfColumnsOnPages(ByRef columnNumberPerPages As List(Of Integer), ByRef printableGrid As C1FlexGridPrintable,
                                                  ByRef documentWithRenderedTable As C1.C1Preview.C1PrintDocument, ByRef numberOfCellsOnEachPage As List(Of Integer))
            ' Derives how many grid columns land on each page across the first row of pages. The
            ' cells on pages 0 to MaxPageX are summed and divided by renderTable.Cols.VectorCount,
            ' stored as numberOfVerticalPages, to give rows per page. Each page's cell count
            ' divided by that gives its column count. For example, VectorCount 10 with pages of 60
            ' and 40 cells gives 10 rows, then 6 and 4 columns.
            Dim numberOfVerticalPages, numberOfColumnsOnPage, numberOfRowsOnPage,
            j, numberOfColumnsOnOnePage, numberOfCells As Integer
            numberOfVerticalPages = 0
            numberOfColumnsOnPage = 0
            numberOfRowsOnPage = 0
            j = 0
            numberOfColumnsOnOnePage = 0
            numberOfCells = 0
            ' Expects the table to be the first child of the printable render object that
            ' GenerateTemporaryDocument placed first in the body; a clone is read, so the document
            ' itself is left as it is.
            Dim renderTable As C1.C1Preview.RenderTable = CType(documentWithRenderedTable.Body.Children(0).Children(0).Clone, C1.C1Preview.RenderTable)
            numberOfVerticalPages = renderTable.Cols.VectorCount
            ' Reads entries 0 to MaxPageX, taking the first pages in index order to be the first
            ' row of pages.
            For i As Integer = 0 To documentWithRenderedTable.Pages.MaxPageX
                numberOfColumnsOnOnePage = numberOfColumnsOnOnePage + numberOfCellsOnEachPage(j)
                j = j + 1
            Next
            ' CInt rounds to the nearest integer, with halves going to even, so 2.5 becomes 2
            ' rather than being truncated.
            numberOfRowsOnPage = CInt(numberOfColumnsOnOnePage / numberOfVerticalPages)
            ' A result below 1 is raised to 1 so the per-page division below never divides by
            ' zero.
            If numberOfRowsOnPage >= 0 AndAlso numberOfRowsOnPage < 1 Then
                numberOfRowsOnPage = 1
            End If
            For i As Integer = 0 To documentWithRenderedTable.Pages.MaxPageX
                numberOfColumnsOnPage = CInt(numberOfCellsOnEachPage(i) / numberOfRowsOnPage)
                columnNumberPerPages.Insert(i, numberOfColumnsOnPage)
            Next

        End Sub

        ''' <summary>
        ''' This method calculates the ranges that span across rows and merges the cells between 
        ''' the starting and ending rows in each fixed column
        ''' </summary>
        ''' <param name="rowNumberPerPages"></param>
        ''' <param name="printableGrid"></param>
        ''' <remarks></remarks>
        Private Sub MergeFixedColumnRangesWithinPages(ByRef rowNumberPerPages As List(Of Integer), ByRef printableGrid As C1FlexGridPrintable)
            ' Column-wise mirror of MergeFixedRowRangesWithinPages: for each visible fixed column
            ' it walks the rows of pages top to bottom, carrying startingRow by reference between
            ' pages and resetting it to 0 for the next column.
            Dim i As Integer = 0
            Dim j, startingRow As Integer
            j = 0
            startingRow = 0
            For i = 0 To Me.FixedColsCount - 1
                If printableGrid.Cols(i).Visible = False Then
                    Continue For
                End If
                For j = 0 To rowNumberPerPages.Count - 1
                    Me.MergeColumnRangesOnOnePage(startingRow, rowNumberPerPages(j), i, printableGrid)
                Next
                'reset starting row index at the beginning of a new column
                startingRow = 0
            Next
        End Sub

        ''' <summary>
        ''' This function calculates if the cells values are equal to merge them
        ''' </summary>
        ''' <param name="startingRowIndex"></param>
        ''' <param name="numberOfRowsOnPage"></param>
        ''' <param name="columnIndex"></param>
        ''' <param name="printableGrid"></param>
        ''' <remarks></remarks>
        Private Sub MergeColumnRangesOnOnePage(ByRef startingRowIndex As Integer, ByVal numberOfRowsOnPage As Integer, ByVal columnIndex As Integer,
                                               ByRef printableGrid As C1FlexGridPrintable)
            ' The walk stops at the grid's last row, even when the per-page row counts reach past
            ' it.
            Dim hcurRow As Integer = startingRowIndex
            ' Groups vertically adjacent equal cells of one column within one page's rows; for
            ' example, A, A, A, B yields ranges covering rows 0 to 2 and row 3. Hidden rows are
            ' stepped over without counting toward numberOfRowsOnPage, and unlike the column walk
            ' there is no zero-size check.
            Dim previousRowCellValue As String = String.Empty
            Dim currentRowCellValue As String = String.Empty
            Dim mergedRange As CellRange = printableGrid.GetCellRange(0, 0)
            Dim i As Integer = 0
            While i < numberOfRowsOnPage
                If hcurRow > printableGrid.Rows.Count - 1 Then
                    'exit out of loop in case there are less rows than they are expected
                    Exit While
                End If
                If Not printableGrid.Rows(hcurRow).Visible Then
                    hcurRow = hcurRow + 1
                    Continue While
                End If
                If i = 0 Then
                    previousRowCellValue = CStr(printableGrid(hcurRow, columnIndex))
                    mergedRange = printableGrid.GetCellRange(hcurRow, columnIndex, hcurRow, columnIndex)
                Else
                    currentRowCellValue = CStr(printableGrid(hcurRow, columnIndex))
                    If (previousRowCellValue = currentRowCellValue) Then
                        ' Extending r2 lets a range span hidden rows between equal cells.
                        mergedRange.r2 = hcurRow
                    Else
                        printableGrid.MergedRanges.Add(mergedRange)
                        mergedRange = printableGrid.GetCellRange(hcurRow, columnIndex, hcurRow, columnIndex)
                    End If
                    previousRowCellValue = currentRowCellValue
                End If
                i = i + 1
                hcurRow = hcurRow + 1
            End While

            ' Closes the last range at the page boundary and passes the next start row back
            ' through startingRowIndex.
            printableGrid.MergedRanges.Add(mergedRange)
            startingRowIndex = hcurRow
        End Sub

        ''' <summary>
        ''' This method calculates the row values for each page
        ''' </summary>
        ''' <param name="rowNumberPerPages"></param>
        ''' <param name="printableGrid"></param>
        ''' <param name="documentWithRenderedTable"></param>
        ''' <param name="numberOfCellsOnEachPage"></param>
        ''' <remarks></remarks>
        Private Sub CalculateNumberOfRowsOnPages(ByRef rowNumberPerPages As List(Of Integer), ByRef printableGrid As C1FlexGridPrintable,
                                               ByRef documentWithRenderedTable As C1.C1Preview.C1PrintDocument, ByRef numberOfCellsOnEachPage As List(Of Integer))
            ' Derives how many grid rows land on each row of pages. The first page of each row of
            ' pages sits at index i * (MaxPageX + 1); for example, two pages across put them at 0
            ' and 2. Their cells are summed and divided by renderTable.Rows.VectorCount to get
            ' cells per row. For example, VectorCount 20 with 60 and 40 cells gives 5 cells per
            ' row, then 12 and 8 rows.
            Dim numberOfHorizontalPages, j, numberOfCellsOnPage, numberOfRowsOnPage,
            numberOfColumnsOnPages, numberOfCells, numberOfCellsOnOnePage As Integer
            numberOfHorizontalPages = 0
            j = 0
            numberOfCellsOnPage = 0
            numberOfRowsOnPage = 0
            numberOfColumnsOnPages = 0
            numberOfCells = 0
            numberOfCellsOnOnePage = 0
            Dim renderTable As C1.C1Preview.RenderTable = CType(documentWithRenderedTable.Body.Children(0).Children(0).Clone, C1.C1Preview.RenderTable)
            numberOfHorizontalPages = renderTable.Rows.VectorCount

            For i As Integer = 0 To documentWithRenderedTable.Pages.MaxPageY
                numberOfColumnsOnPages = i * (documentWithRenderedTable.Pages.MaxPageX + 1)
                numberOfCellsOnOnePage = numberOfCellsOnOnePage + numberOfCellsOnEachPage(numberOfColumnsOnPages)
                j = j + 1
            Next
            numberOfCellsOnPage = CInt(numberOfCellsOnOnePage / numberOfHorizontalPages)
            For i As Integer = 0 To documentWithRenderedTable.Pages.MaxPageY
                numberOfColumnsOnPages = i * (documentWithRenderedTable.Pages.MaxPageX + 1)
                numberOfRowsOnPage = CInt(numberOfCellsOnEachPage(numberOfColumnsOnPages) / numberOfCellsOnPage)
                rowNumberPerPages.Insert(i, numberOfRowsOnPage)
            Next

        End Sub


        ''' <summary>
        ''' Generates a temporary render table document object with objects from the flexgrid
        ''' </summary>
        ''' <param name="printableGrid"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GenerateTemporaryDocument(ByRef printableGrid As C1FlexGridPrintable) As C1.C1Preview.C1PrintDocument

            'generetaing a CRPD with the table (RenderTable object) content from the grid
            Dim newDocument As C1.C1Preview.C1PrintDocument = New C1.C1Preview.C1PrintDocument()
            newDocument.PageLayouts.Default = PageLayouts.Default
            newDocument.PageLayout = PageLayout
            Dim renderTable As C1.C1Preview.RenderC1Printable = New C1.C1Preview.RenderC1Printable()
            ' This changes the grid itself; ReprocessMergingOfHeaders switches it to Custom
            ' afterwards.
            printableGrid.AllowMerging = AllowMergingEnum.None
            renderTable.Object = printableGrid
            renderTable.RepeatBordersHorz = True
            renderTable.RepeatBordersVert = True
            renderTable.SplitHorzBehavior = SplitBehaviorEnum.SplitIfNeeded
            renderTable.SplitVertBehavior = SplitBehaviorEnum.SplitIfNeeded
            renderTable.Width = "auto"

            newDocument.Body.Children.Add(renderTable)
            newDocument.Generate()
            Return newDocument
        End Function
        ''' <summary>
        ''' This method calculates how many cells of the RenderTable number are contained by each page
        ''' </summary>
        ''' <param name="documentWithRenderedTable"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetNumberOfRenderTableCellsOnEachPage(ByRef documentWithRenderedTable As C1.C1Preview.C1PrintDocument) As List(Of Integer)
            ' For each page, finds the first printable fragment whose first child is a table
            ' fragment and counts that fragment's children as the page's cells; pages without one
            ' record 0. Exit For leaves only the fragment loop, so every page still gets an entry.
            Dim numberOfCellsOnEachPage As List(Of Integer) = New List(Of Integer)
            Dim renderedTable As C1.C1Preview.RenderTableFragment = Nothing
            Dim renderFragment As C1.C1Preview.RenderFragment = Nothing
            Dim numberOfCells As Integer = 0



            For Each renderPage As C1.C1Preview.Page In documentWithRenderedTable.Pages
                numberOfCells = 0
                For Each renderFragment In renderPage.Fragments
                    If TypeOf renderFragment Is C1.C1Preview.RenderC1PrintableFragment Then
                        If TypeOf renderFragment.Children(0) Is C1.C1Preview.RenderTableFragment Then
                            renderedTable = CType(renderFragment.Children(0), C1.C1Preview.RenderTableFragment)
                            numberOfCells = renderedTable.Children.Count
                            Exit For
                        End If
                    End If
                Next

                ' Insert at the page's Index keeps the list in page order, as long as pages are
                ' enumerated from index 0 upward.
                numberOfCellsOnEachPage.Insert(renderPage.Index, numberOfCells)
            Next

            Return numberOfCellsOnEachPage
        End Function


        ''' <summary>
        ''' Renders a copy of the chart into the document, scaled to fit the printable page area.
        ''' </summary>
        ''' <param name="chartToRender"></param>
        ''' <remarks></remarks>
        Public Sub InsertC1Chart2D(ByRef chartToRender As C1.Win.C1Chart.C1Chart)

            ' Renders a copy of the chart so that scaling leaves the on-screen chart unchanged.
            ' The copy is made by saving the chart to a string and loading it into a new C1Chart.
            ' It is never split across pages and fills 100% of the available width and height.
            ' TmpMsg collects a size trace that is shown only when ShowSizeTrace is True.
            Dim hRenderC1Printable As New C1.C1Preview.RenderC1Printable(Me)
            Dim CHT As New C1.Win.C1Chart.C1Chart
            Dim Chart2D As String
            Dim msg As String
            Chart2D = chartToRender.SaveChartToString()
            CHT.LoadChartFromString(Chart2D)

            hRenderC1Printable.Object = CHT

            hRenderC1Printable.SplitHorzBehavior = SplitBehaviorEnum.Never
            hRenderC1Printable.SplitVertBehavior = SplitBehaviorEnum.Never
            hRenderC1Printable.Width = "100%"
            hRenderC1Printable.Height = "100%"

            ' The factor is computed from the original chart's pixel size and the page area left
            ' after header, footer and logo.
            Dim ChartScaleFactor As Double = Me.GetScaleFactor(chartToRender)
            Dim ChartSize As Size
            Dim TmpMsg As String
            msg = ""
            TmpMsg = "CHart scale before render > " & ChartScaleFactor.ToString & vbCrLf

            ChartSize = New Drawing.Size(chartToRender.Size.Width, chartToRender.Size.Height)


            TmpMsg = TmpMsg + "Original chart size W H > " + ChartSize.Width.ToString + ", " + ChartSize.Height.ToString + vbCrLf

            ' The copy takes the original's pixel size before scaling, so the factor applies to
            ' the same dimensions it was computed from.
            CHT.Size = ChartSize

            TmpMsg = TmpMsg + "Chart to render chart size W H > " + ChartSize.Width.ToString + ", " + ChartSize.Height.ToString + vbCrLf + vbCrLf

            ChartSize = CHT.Size
            ' Scaling by the same factor on both axes keeps the aspect ratio; for example, 800 by
            ' 600 scaled by 0.9 becomes 720 by 540.
            CHT.Scale(New SizeF(ChartScaleFactor, ChartScaleFactor))
            TmpMsg = TmpMsg + "Scaled chart size W H > " + CHT.Size.Width.ToString + ", " + CHT.Size.Height.ToString + vbCrLf + vbCrLf

            Try
            Catch ex As Exception

            End Try

            hRenderC1Printable.Object = CHT

            Me.RenderBlock(hRenderC1Printable)


            'DEBUG

            TmpMsg = TmpMsg + "After render chart size W H > " + CHT.Size.Width.ToString + ", " + CHT.Size.Height.ToString + vbCrLf + vbCrLf

            TmpMsg = TmpMsg + "Original chart size check at the end W H > " + chartToRender.Size.Width.ToString + ", " + chartToRender.Size.Height.ToString + vbCrLf

            ' The size trace built up in TmpMsg is shown only when ShowSizeTrace is True.
            If ShowSizeTrace Then
                MessageBox.Show(TmpMsg)
            End If
            ' The copy is disposed once its block has been added to the document.
            CHT.Dispose()
            CHT = Nothing

        End Sub


        ''' <summary>
        ''' Converts the printable page area from millimetres to screen pixels, using the chart's
        ''' DPI. The height also loses the rule heights in millimetres, then the 25-pixel text
        ''' allowances and the logo height. At 96 DPI on an A4 page with 20 mm margins, the width is
        ''' 170 / 25.4 * 96, which rounds to 643. With both rules and no logo the height is 933.5 -
        ''' 50, which rounds to 884. For an 800 by 600 chart the factors are 0.804 and 1.473.
        ''' </summary>
        Private Function GetScaleFactor(ByRef chartToRender As C1.Win.C1Chart.C1Chart) As Double
            Dim gr As Graphics = chartToRender.CreateGraphics()
            Dim htmlScaleFactor As Double
            Dim documentWidthInScreenPixels As Integer = CInt((PageLayout.PageSettings.Width.ConvertUnit(UnitTypeEnum.Mm) - Me.PageLayout.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Mm) - Me.PageLayout.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Mm)) / 25.4 * gr.DpiX)
            Dim documentHeightInScreenPixels As Integer = CInt((PageLayout.PageSettings.Height.ConvertUnit(UnitTypeEnum.Mm) - Me.PageLayout.PageSettings.BottomMargin.ConvertUnit(UnitTypeEnum.Mm) - Me.PageLayout.PageSettings.TopMargin.ConvertUnit(UnitTypeEnum.Mm) - hBottomLine - fBottomLine) / 25.4 * gr.DpiY - headerHeight - footerHeight - imageHeight)
            Dim chartWidthInScreenPixels As Integer = chartToRender.Width
            Dim chartHeightInScreenPixels As Integer = chartToRender.Height
            Dim widthFactor As Double = documentWidthInScreenPixels / chartWidthInScreenPixels
            Dim heightFactor As Double = documentHeightInScreenPixels / chartHeightInScreenPixels
            Dim msg As String = ""

            If ShowSizeTrace Then
                msg = "documentWidthInScreenPixels >     " + documentWidthInScreenPixels.ToString + vbCrLf +
                "chartWidthInScreenPixels >     " + chartWidthInScreenPixels.ToString + vbCrLf +
                "widthFactor >     " + widthFactor.ToString + vbCrLf +
                vbCrLf +
                "documentHeightInScreenPixels >     " + documentHeightInScreenPixels.ToString + vbCrLf +
                "chartHeightInScreenPixels >     " + chartHeightInScreenPixels.ToString + vbCrLf +
                vbCrLf +
                "heightFactor >     " + heightFactor.ToString + vbCrLf +
                vbCrLf +
                "Height.ConvertUnit(UnitTypeEnum.Mm) >     " + PageLayout.PageSettings.Height.ConvertUnit(UnitTypeEnum.Mm).ToString + vbCrLf +
                "Width.ConvertUnit(UnitTypeEnum.Mm) >     " + PageLayout.PageSettings.Width.ConvertUnit(UnitTypeEnum.Mm).ToString + vbCrLf
            End If
            ' The smaller factor is used so that the chart fits in both directions; in the example
            ' that is 0.804.
            If widthFactor < heightFactor Then
                htmlScaleFactor = widthFactor
            Else
                htmlScaleFactor = heightFactor
            End If
            If ShowSizeTrace Then
                msg = msg + vbCrLf + "TotalHightFactor >     " + htmlScaleFactor.ToString
                MessageBox.Show(msg)
            End If

            gr.Dispose()
            ' The chosen factor is reduced by 2% to leave some slack; 0.804 becomes about 0.788.
            Return htmlScaleFactor * 0.98
        End Function

#End Region

#Region " * Event Handlers * "

        ''' <summary>
        ''' Runs at the start of every generation, so changes made to PageSettingsExtended,
        ''' ReportName, Filters or Author between runs show up in the next header and footer.
        ''' </summary>
        Private Sub OnDocumentGenerateStarting(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.DocumentStarting
            ' if page settings where specified
            'or an image file is used that will be displayed in the header
            Me.AdaptPageLayoutToExtendedPageSettings()
        End Sub

#End Region

#Region "Helper procedures"

        ''' <summary>
        ''' Counts how many consecutive rows, starting at nRow, hold the same data as nRow in column
        ''' nCol; the result is at least 1. For example, X, X, Y gives 2. When nRow is the last row,
        ''' reading nRow + 1 throws, and the catch returns 1; any other comparison error returns the
        ''' count reached so far.
        ''' </summary>
        Private Function CountSameRows(ByVal MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal nRow As Integer, ByVal nCol As Integer) As Integer
            Dim iCount As Integer = 1
            Try
                Do While MyGridControl.GetData(nRow, nCol) = MyGridControl.GetData(nRow + iCount, nCol)
                    iCount += 1
                    If nRow + iCount > MyGridControl.Rows.Count - 1 Then Exit Do
                Loop
                Return iCount
            Catch e As Exception
                Return iCount
            End Try
        End Function

        ''' <summary>
        ''' Column-wise mirror of CountSameRows: counts consecutive columns from nCol whose data
        ''' equals that of nCol, stopping at the last column; any exception returns the count
        ''' reached so far.
        ''' </summary>
        Private Function CountSameCols(ByVal myGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal nRow As Integer, ByVal nCol As Integer) As Integer
            Dim count As Integer = 1
            Try
                Do While myGridControl.GetData(nRow, nCol) = myGridControl.GetData(nRow, nCol + count)
                    count += 1
                    If nCol + count > myGridControl.Cols.Count - 1 Then Exit Do
                Loop
                Return count
            Catch e As Exception
                Return count
            End Try
        End Function

        ''' <summary>
        ''' Weighted luminance of 30% red, 59% green and 11% blue, given back as an opaque gray. For
        ''' example, pure red gives 76.5, and CInt rounds that half to even, giving 76.
        ''' </summary>
        Private Function GetGrayscaleFromColor(ByVal oColor As Color) As Color
            Dim nCol As Integer = CInt(oColor.R * 0.3 + oColor.G * 0.59 + oColor.B * 0.11)
            Return Color.FromArgb(nCol, nCol, nCol)
        End Function

        ''' <summary>
        ''' Expands the &amp;-markers of CON_HEADERTEXT and CON_FOOTERTEXT. Page markers become page
        ''' tags, date and time markers use DocumentInfo.CreationTime, &amp;w, &amp;author and
        ''' &amp;company come from DocumentInfo, and &amp;u is removed. Replace compares
        ''' case-sensitively, so &amp;d and &amp;D stay distinct. None of the earlier markers occurs
        ''' inside "&amp;author" or "&amp;company". Concatenating with "" turns a Nothing input into
        ''' an empty string.
        ''' </summary>
        Private Function GetText(ByVal sText As String) As String

            Dim hRes As String = "" & sText

            hRes = Replace(hRes, "&p", "[@@PageNo@@]")
            hRes = Replace(hRes, "&P", "[@@PageCount@@]")
            hRes = Replace(hRes, "&d", Format(MyBase.DocumentInfo.CreationTime, "short date"))
            hRes = Replace(hRes, "&D", Format(MyBase.DocumentInfo.CreationTime, "long date"))
            hRes = Replace(hRes, "&t", Format(MyBase.DocumentInfo.CreationTime, Application.CurrentCulture.DateTimeFormat.ShortTimePattern))
            hRes = Replace(hRes, "&T", Format(MyBase.DocumentInfo.CreationTime, Application.CurrentCulture.DateTimeFormat.LongTimePattern))
            hRes = Replace(hRes, "&w", MyBase.DocumentInfo.Title)
            hRes = Replace(hRes, "&u", "")
            hRes = Replace(hRes, "&author", MyBase.DocumentInfo.Author)
            hRes = Replace(hRes, "&company", MyBase.DocumentInfo.Company)

            Return "" & hRes
        End Function

#End Region

    End Class 'QueryContextPrintDocument


End Namespace
