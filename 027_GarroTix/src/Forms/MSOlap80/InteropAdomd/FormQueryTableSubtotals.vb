' A dockable document form that hosts a CubePlayerSubTotalSource control inside a SmartPanel on
' MainPanelViewer, passes subtotal runs and language changes through to it, and prints its grid.
' InitialiseControls creates QueryTableSource, so it has to run before ExecuteSubtotals, printing
' or IsTableDisplayEnabled can return anything useful. Print output is built by
' GeneratePrintDocumentContents, which two paths share. OnPrint calls it directly and then shows
' the print dialog. OnPrintSetup passes it as a delegate to a new QueryContextPrintSource tab.
' mvarPrintDocumentFailed carries a build failure from the generator back to OnPrint.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions


Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryTableSubtotals
    Inherits GarroTix.DockingManager.DockContent
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Backing field for SelectedLanguage; the setter only acts when a different value is assigned.
    ''' </summary>
    Protected mvarSelectedLanguage As Connectors.MSOlap80.Constants.LanguageEnum
    ''' <summary>
    ''' Culture picked by the SelectedLanguage setter from the chosen language; a language not
    ''' listed in the Select Case keeps whatever culture was set before.
    ''' </summary>
    Protected mvarCulture As Globalization.CultureInfo
    ''' <summary>
    ''' Set only by the catch in GeneratePrintDocumentContents and never cleared there, so OnPrint
    ''' resets it before each build and checks it afterwards to skip the print dialog.
    ''' </summary>
    Private mvarPrintDocumentFailed As Boolean

#Region " My Public definitions "

    ''' <summary>
    ''' The panel is registered with MainPanelViewer before the source control is added to it. The
    ''' image lists and language are assigned before InitialiseControlState so that call runs with
    ''' them already in place.
    ''' </summary>
    Protected Overridable Sub InitialiseControls()

        TablePanel = New GarroTix.Controls.SmartPanel.SmartPanel
        TablePanel.SmartPanelViewer = MainPanelViewer
        TablePanel.Name = "TablePanel"

        MainPanelViewer.SmartPanels.Add(TablePanel)

        QueryTableSource = New GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerSubTotalSource
        QueryTableSource.Dock = System.Windows.Forms.DockStyle.Fill

        QueryTableSource.ShowHeaders = True
        QueryTableSource.ImageList16 = ImageList16
        QueryTableSource.ImageList16Olap = ImageList16Olap
        QueryTableSource.SelectedLanguage = SelectedLanguage
        QueryTableSource.InitialiseControlState()


        TablePanel.Controls.Add(QueryTableSource)

    End Sub


    ''' <summary>
    ''' Both overloads pass their ByRef arguments straight to the hosted control, so anything the
    ''' control does to them reaches the caller.
    ''' </summary>
    Public Overridable Sub ExecuteSubtotals(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyQueryResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)
        Call QueryTableSource.ExecuteSubtotals(MyGridControl, MyQueryResult)
    End Sub

    Public Overridable Sub ExecuteSubtotals(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyQueryResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStaticResult)
        Call QueryTableSource.ExecuteSubtotals(MyGridControl, MyQueryResult)
    End Sub

    Public Overridable Sub OnMenuExportToExcel(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The null check lets the SelectedLanguage setter call this before InitialiseControls has
    ''' created the hosted control.
    ''' </summary>
    Public Overridable Sub ResetLocalization() Implements Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        If QueryTableSource IsNot Nothing Then QueryTableSource.SelectedLanguage = SelectedLanguage
    End Sub


    Public Overridable Property SelectedLanguage() As Connectors.MSOlap80.Constants.LanguageEnum Implements Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As Connectors.MSOlap80.Constants.LanguageEnum)

            ' Reassigning the current language does nothing, so ResetLocalization is not run
            ' again.
            If mvarSelectedLanguage <> value Then

                mvarSelectedLanguage = value

                ' Only on the first change is the culture seeded; the Select Case below then
                ' overwrites it for any listed language.
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If

                Select Case mvarSelectedLanguage
                    Case Connectors.MSOlap80.Constants.LanguageEnum.English
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.Croatian
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.French
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.German
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case Connectors.MSOlap80.Constants.LanguageEnum.Spanish
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select

                ' Pushes the new language down to the hosted control.
                ResetLocalization()

            End If
        End Set
    End Property


    Public Overridable Sub OnPrintSetup(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

        Dim Subtotals As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource = Nothing
        Dim ShortTabText As String = "PP"

        Try

            ' Exits without a message when no document is active or the active document's form has
            ' no Tag.
            If GetBaseForm.DockingPanel.ActiveDocument Is Nothing Then Exit Sub
            If GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            ' The print source gets GeneratePrintDocumentContents as its content builder, so it
            ' produces the same output as OnPrint.
            Subtotals = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource(AddressOf Me.GeneratePrintDocumentContents)

            ' IsSubclassOf is false for BaseObject itself, so only derived types add their
            ' ItemName. For ItemName "SalesByRegion" the text is "PP_SalesByRegion", which has 16
            ' characters. It is cut to its first 15 and "..." is appended, giving
            ' "PP_SalesByRegio...".
            If (Not Me.Tag Is Nothing) AndAlso (Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject))) Then
                ShortTabText += "_" + DirectCast(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
            End If
            If ShortTabText.Length > 15 Then
                Subtotals.Text = ShortTabText.Substring(0, System.Math.Min(15, ShortTabText.Length)) + "..."
            Else
                Subtotals.Text = ShortTabText
            End If
            Subtotals.TabText = Subtotals.Text
            Subtotals.DockAreas = DockingManager.DockAreas.Document
            Subtotals.DockPadding.All = 2
            Subtotals.CloseButton = True
            Subtotals.HideOnClose = False
            ' The new tab joins this form's dock panel and pane and shares its Tag, which the
            ' generator reads for titles.
            Subtotals.DockPanel = Me.GetBaseForm().DockingPanel
            Subtotals.Tag = Me.Tag
            Subtotals.PanelPane = Me.PanelPane
            Subtotals.DockState = DockingManager.DockState.Document
            Subtotals.Show(Me.GetBaseForm().DockingPanel)
            Subtotals.DisplayDocument()
        Catch ex As Exception
            ' If setup fails, the half-built tab is closed and this form gets focus back. The
            ' error is shown with any inner exception message appended after "--".
            If Subtotals IsNot Nothing Then
                Subtotals.Close()
            End If
            Me.Activate()
            If Not ex.InnerException Is Nothing Then
                MessageBox.Show(ex.Message + "--" + ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' MainPanelViewer is undocked while the document is built, and the Finally block restores its
    ''' dock style even on failure. Errors are caught here and shown, and mvarPrintDocumentFailed is
    ''' set instead of rethrowing.
    ''' </summary>
    Private Sub GeneratePrintDocumentContents(ByVal MyPrintDocument As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintDocument)

        Dim LastDock As System.Windows.Forms.DockStyle
        ' The title style is a child of the print document's style, and its font is changed to 16 pt bold
        ' before the item name is rendered.
        Dim MyStyleTitle As C1.C1Preview.Style = MyPrintDocument.Style.Children.Add()

        Try

            LastDock = MainPanelViewer.Dock
            MainPanelViewer.Dock = System.Windows.Forms.DockStyle.None

            With MyPrintDocument

                ' Document info is filled before StartDoc, so the title page below can use the
                ' ItemName title.
                SetDocumentInfo(.DocumentInfo)

                .StartDoc()

                If Not Me.Tag Is Nothing Then
                    If Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) Then
                        .DocumentInfo.Title = DirectCast(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                    End If
                End If

                .GenerateTitlePage(.DocumentInfo.Title)

                ' This block runs when there is no table result. With only a static result, it
                ' renders the static panel info and the grid, and the second block is skipped.
                If QueryTableSource.QueryTableResult Is Nothing Then

                    If .PageSettingsExtended.IncludeObjectProperties Then
                        MyStyleTitle.Font = New System.Drawing.Font(MyStyleTitle.Font.FontFamily, 16, System.Drawing.FontStyle.Bold)
                        ' The DirectCast calls throw if Tag is not of the cast type. The catch
                        ' below handles this and marks the build as failed.
                        .RenderBlockText(DirectCast(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName, MyStyleTitle)
                        .RenderBlockText(" ")
                        .InsertQueryStaticResultPanelInfo(DirectCast(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel), "")
                        .NewPage()
                    End If

                    .InsertC1FlexGrid(QueryTableSource.GridQueryResults)
                End If

                ' This block runs when there is no static result. With only a table result, it
                ' renders the table result info and the grid.
                If QueryTableSource.QueryStaticResult Is Nothing Then

                    If .PageSettingsExtended.IncludeObjectProperties Then
                        MyStyleTitle.Font = New System.Drawing.Font(MyStyleTitle.Font.FontFamily, 16, System.Drawing.FontStyle.Bold)
                        .RenderBlockText(DirectCast(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName, MyStyleTitle)
                        .RenderBlockText(" ")
                        .InsertQueryTableResultInfo(QueryTableSource.QueryTableResult, "")
                        .NewPage()
                    End If

                    .InsertC1FlexGrid(QueryTableSource.GridQueryResults)
                End If
                .EndDoc()

            End With

        Catch ex As Exception
            mvarPrintDocumentFailed = True
            If Not ex.InnerException Is Nothing Then
                MessageBox.Show(ex.Message + "--" + ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            ' Restores the dock style saved before generation.
            MainPanelViewer.Dock = LastDock
        End Try
    End Sub

    ''' <summary>
    ''' The wait cursor covers only document generation and is restored before the print dialog
    ''' opens. A failed build returns without printing, because the generator has already reported
    ''' the error.
    ''' </summary>
    Public Overridable Sub OnPrint(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

        Try

            Dim MyPrintDocument As New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintDocument
            Dim LastCursor As Windows.Forms.Cursor

            LastCursor = Me.GetBaseForm.Cursor
            Me.GetBaseForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

            mvarPrintDocumentFailed = False
            Call GeneratePrintDocumentContents(MyPrintDocument)

            Me.GetBaseForm.Cursor = LastCursor
            If mvarPrintDocumentFailed Then Exit Sub

            'show printing dialog 
            MyPrintDocument.Print(MyPrintDocument.PageLayout.PageSettings.ToPageSettings.PrinterSettings, True)

        Catch ex As System.ComponentModel.Win32Exception
            ' A Win32Exception with this ErrorCode is reported with the printer-not-found text;
            ' any other code gets the generic message plus the exception text.
            If ex.ErrorCode = -2147467259 Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_PRINTER_NOT_FOUND, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN + " " + ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN + " " + ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' ParentForm is converted to MainFormBase on return; callers such as OnPrint and
    ''' SetDocumentInfo use the result without a null check.
    ''' </summary>
    Private Function GetBaseForm() As GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Return Me.ParentForm
    End Function

    ''' <summary>
    ''' The title is set only when Tag derives from BaseObject. Author and creator both come from
    ''' the Windows user name, the company comes from the hosting main form, and the creation time
    ''' is the current local time.
    ''' </summary>
    Private Sub SetDocumentInfo(ByVal MyDocInfo As C1.C1Preview.DocumentInfo)

        With MyDocInfo
            If Not Me.Tag Is Nothing Then
                If Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) Then
                    .Title = DirectCast(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                End If
            End If
            .Author = System.Environment.UserName
            .Creator = System.Environment.UserName
            .Comment = ""
            .Company = Me.GetBaseForm.CompanyName
            .CreationTime = Now()

        End With

    End Sub

    ''' <summary>
    ''' Exposes the hosted control created by InitialiseControls; it is Nothing before that call.
    ''' </summary>
    Public Overridable ReadOnly Property CubePlayerSubTotalSource() As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerSubTotalSource
        Get
            Return Me.QueryTableSource
        End Get
    End Property

    ''' <summary>
    ''' True only when the hosted grid exists and has at least one row; each missing level
    ''' short-circuits to False.
    ''' </summary>
    Public Overridable ReadOnly Property IsTableDisplayEnabled() As Boolean
        Get
            If Me.QueryTableSource Is Nothing Then Return False
            If Me.QueryTableSource.GridQueryResults Is Nothing Then Return False
            If Me.QueryTableSource.GridQueryResults.Rows Is Nothing Then Return False
            If Me.QueryTableSource.GridQueryResults.Rows.Count <= 0 Then Return False
            Return True
        End Get
    End Property

#End Region

End Class

End Namespace
