' Runs a dialog for browsing, creating, deleting, exporting and choosing the default among the
' graph colour schemes held in the main form's SolutionClient collection. The combo box lists the
' stored schemes in collection order, followed by one user-defined entry at index Count. Each
' change of selection rebuilds a three-column grid of 52 colour rows: background, plot area and
' data points 1 to 50. Showing a stored scheme by index clones it into mvarUserDefinedSchema, the
' working copy that the user-defined entry displays, that the colour picker edits and that Save
' stores under a new name. Every colour cell carries its own grid style named after the schema
' property it shows, and that name is how a picked colour finds its way back into the working
' copy. The mvarFirstPass flag gates the combo handler so the list can be refilled without a grid
' rebuild.
#Region " Imported namespaces "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp

#End Region 'Imported namespace

Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' Dialog whose result is reported through the inherited mvarDialogOk flag, which the OK and Cancel
''' paths set before hiding the form. Apart from that result, its buttons act at once on the shared
''' scheme collection and on the main form's CPConfiguration.
''' </summary>
Public Class DialogConfigGraphColors

#Region " Constants and class variables used to store field index in the grid "

    ''' <summary>
    ''' Gate for cboColorSchema_SelectedIndexChanged: while False the handler ignores selection
    ''' changes. It stays False through the constructor's first fill of the combo, so the grid is
    ''' built once, by the explicit InitialiseGrid call. ButtonSave_Click lowers it briefly to
    ''' refill the list without a rebuild.
    ''' </summary>
    Private mvarFirstPass As Boolean = False
    ''' <summary>
    ''' Grid column indexes shared by the header row, both PrepareGrid overloads and
    ''' ButtonSelect_Click. Column 0 holds the category, column 1 the item label and column 2 the
    ''' colour swatch, whose cell style carries the colour.
    ''' </summary>
    Private Const FIELD_CATEGORY As Integer = 0
    Private Const FIELD_ITEM As Integer = 1
    Private Const FIELD_COLOR As Integer = 2
    ''' <summary>
    ''' Combo text for the last entry, which sits at index Count of the scheme collection.
    ''' UpdateButtonStatus and InitialiseGrid recognise that entry by its index, not by this text.
    ''' </summary>
    Private Const USER_DEFINED_SCHEMA As String = "User defined scheme"
    ''' <summary>
    ''' Working copy edited by the dialog. It starts as Nothing and is replaced by a clone of
    ''' whichever stored scheme PrepareGrid(Integer) last displayed. It is what the user-defined
    ''' entry shows, what ButtonSelect_Click writes colours into and what ButtonSave_Click names and
    ''' stores.
    ''' </summary>
    Private mvarUserDefinedSchema As QueryGraphColorSchema

#End Region 'Constants and class variables used to store field index 

#Region " Class constructor and destructor "

    ''' <summary>
    ''' Order matters here: the combo is filled and index 0 selected before the grid is built, and
    ''' only afterwards is mvarFirstPass raised, so the selection made during the fill does not
    ''' trigger a second build. After construction the working copy is a clone of the first stored
    ''' scheme, when the collection has one.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Llamada requerida por el Diseñador de Windows Forms.
        InitializeComponent()

        ' Cleared before the first grid build; it only becomes a scheme when PrepareGrid(Integer)
        ' finds a stored scheme to clone. With an empty collection it stays Nothing, so Save exits
        ' early and the user-defined entry shows only the header row.
        mvarUserDefinedSchema = Nothing

        ' Valores iniciales de la interfaz de usuario
        InitialiseControlState()
        ' Called directly because SelectedIndexChanged is still gated off at this point. It builds
        ' the grid for index 0 and ends with the first UpdateButtonStatus call.
        InitialiseGrid()

        ' Lets the form see key presses before the focused control, so
        ' DialogPopupCreateFile_KeyDown can map Enter and Escape to OK and Cancel from anywhere in
        ' the dialog.
        Me.KeyPreview = True

        ' From here on, any change of combo selection to a valid index rebuilds the grid.
        mvarFirstPass = True

        ' Captions, images and the icon come from resources and the main form. Any exception here
        ' is swallowed, which skips the remaining assignments in the block but still lets the
        ' dialog open.
        Try

            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_CONFIG_GRAPH_SCHEMA_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_CONFIG_GRAPH_SCHEMA_TITLE

            Me.LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            Me.LabelColorSchemas.Text = My.Resources.CubePlayerLocalization.ELEMENT_COLOR_SCHEMAS
            Me.LabelDefault.Text = My.Resources.CubePlayerLocalization.ELEMENT_DEFAULT
            Me.LabelDefinedColors.Text = My.Resources.CubePlayerLocalization.ELEMENT_DEFINED_GRAPH_COLORS
            Me.ButtonDefault.Text = My.Resources.CubePlayerLocalization.ELEMENT_SET_AS_DEFAULT
            Me.ButtonSave.Text = My.Resources.CubePlayerLocalization.ELEMENT_SAVE
            Me.ButtonSelect.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.ButtonExport.Text = My.Resources.CubePlayerLocalization.ELEMENT_EXPORT
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ' Los botones
            ButtonHelp.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ' The images come from the main form's ImageList16, so FormMain.MainForm must already
            ' be set; if it is not, the exception is caught and these buttons keep whatever images
            ' they had.
            ButtonOk.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

            ' Icono del formulario
            Me.Icon = GarroTix.CubePlayer.Viewer.FormMain.MainForm.Icon

            AddHandler ButtonExport.MouseDown, AddressOf OnButtonExportMouseDown

        Catch ex As Exception

        End Try

    End Sub

#End Region 'Class constructor and destructor

#Region " Gestión de consultas de ayuda y cierre del formulario "

    ''' <summary>
    ''' Cancel reports a negative result through the base class flag and hides the form. Hiding
    ''' keeps the instance alive, so whoever showed the dialog can still read the result afterwards.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        MyBase.mvarDialogOk = False
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Opens the colour-scheme help topic in the main form's selected language, owned by this
    ''' window's handle. A failure to show help is swallowed and does not propagate out of the click
    ''' handler.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        Try
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.HelpColorSchema, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' OK only records a positive result and hides. It writes nothing to the scheme collection or
    ''' the configuration itself; Save, Delete and the default button act at the moment they are
    ''' clicked.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        MyBase.mvarDialogOk = True
        Me.Hide()

    End Sub

#End Region 'Gestión de consultas de ayuda y cierre del formulario 

#Region " Initialise control interface "

    ''' <summary>
    ''' Refills the combo from the shared scheme collection, then appends the user-defined entry and
    ''' selects index 0. Selecting 0 after the clear raises SelectedIndexChanged, so when
    ''' mvarFirstPass is True this method also rebuilds the grid for the first entry. Example: with
    ''' 8 stored schemes the combo holds 9 items and the user-defined entry sits at index 8.
    ''' </summary>
    Private Sub InitialiseControlState()
        ' Init combobox with the color schemas
        cboColorSchema.Items.Clear()

        ' With no collection, or an empty one, the combo ends up holding only the user-defined
        ' entry, at index 0.
        If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then
            If FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                ' Combo position mirrors collection position: combo index i names collection item
                ' i. Every index-based lookup in this class relies on that.
                For Each colorSchema As QueryGraphColorSchema In FormMain.MainForm.SolutionClient.QueryGraphColorSchemas
                    cboColorSchema.Items.Add(colorSchema.ItemName)

                    ' TextBoxDefault shows the last scheme flagged IsDefault. The box is not
                    ' cleared beforehand, so when no scheme is flagged it keeps whatever name it
                    ' held.
                    If colorSchema.IsDefault Then TextBoxDefault.Text = colorSchema.ItemName
                Next
            End If

        End If

        ' The user-defined entry goes last, at index Count, which is the position that
        ' UpdateButtonStatus and InitialiseGrid test for.
        cboColorSchema.Items.Add(USER_DEFINED_SCHEMA)
        ' Index 0 exists here in every case, because the user-defined entry was just added.
        cboColorSchema.SelectedIndex = 0

    End Sub

#End Region 'Initialise control interface

#Region " Rellenar la lista de sustituciones en el tab order "

    ''' <summary>
    ''' Rebuilds the whole grid for the current combo entry. It resets rows, columns and styles,
    ''' writes the header row, adds the 52 colour rows through one of the PrepareGrid overloads,
    ''' makes the first data row current and refreshes the buttons. With no selection it returns
    ''' before touching the grid or the buttons.
    ''' </summary>
    Private Sub InitialiseGrid()
        ' Rellenar la grid
        If cboColorSchema.SelectedIndex < 0 Then
            Exit Sub
        End If

        ' Three shared styles: one for the header row, one for the category and item columns and
        ' one for the colour column. PrepareGrid later gives each colour cell its own per-property
        ' style.
        Dim MyTitleCellStyle As C1.Win.C1FlexGrid.CellStyle = Me.GridQueryResults.Styles.Add("FixedRow")
        MyTitleCellStyle.Font = New Drawing.Font(Me.GridQueryResults.Font, FontStyle.Regular)
        MyTitleCellStyle.BackColor = SystemColors.ControlLight
        MyTitleCellStyle.ForeColor = SystemColors.ControlText
        MyTitleCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

        ' Row header cell style
        Dim MyRowHeaderCellStyle As C1.Win.C1FlexGrid.CellStyle = Me.GridQueryResults.Styles.Add("RowHeader")
        MyRowHeaderCellStyle.Font = New Drawing.Font(Me.GridQueryResults.Font, FontStyle.Regular)
        MyRowHeaderCellStyle.BackColor = SystemColors.ControlLight
        MyRowHeaderCellStyle.ForeColor = SystemColors.ControlText
        MyRowHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        MyRowHeaderCellStyle.Border.Color = SystemColors.ControlDark

        ' Measure cell style
        Dim MyMeasureCellStyle As C1.Win.C1FlexGrid.CellStyle = Me.GridQueryResults.Styles.Add("MeasureCol")
        MyMeasureCellStyle.Font = New Drawing.Font(Me.GridQueryResults.Font, FontStyle.Regular)
        MyMeasureCellStyle.BackColor = SystemColors.HighlightText
        MyMeasureCellStyle.ForeColor = SystemColors.ControlText
        MyMeasureCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

        With Me.GridQueryResults

            ' Limpiar el contenido de la grid
            .Redraw = False
            ' Drawing is suspended while rows and columns are reset to zero and cleared, so the
            ' previous scheme's rows disappear and the new ones appear in one repaint.
            .Rows.Count = 0
            .Rows.Fixed = 0
            .Cols.Count = 0
            .Cols.Fixed = 0
            .Clear()
            .Styles.Clear()
            ' The empty area below the last row takes the same light system colour as the headers.
            .Styles.EmptyArea.BackColor = SystemColors.ControlLight

            ' Asignar el número total de filas y columnas
            .Rows.Count = 1
            ' The grid starts with one fixed header row and three columns; PrepareGrid grows
            ' Rows.Count one row at a time from here.
            .Cols.Count = 3
            .Rows.Fixed = 1

            ' Column widths
            .Cols(FIELD_CATEGORY).Width = 100
            ' Widths are 100 for category, 100 for item and 308 for the colour swatch, 508 in all.
            .Cols(FIELD_ITEM).Width = 100
            .Cols(FIELD_COLOR).Width = 308

            ' Assign cells style
            .Rows(0).Style = MyTitleCellStyle

            ' Column styles
            .Cols(0).Style = MyRowHeaderCellStyle
            ' Both text columns share the row-header style; column 2 uses the plain measure style
            ' until per-cell colour styles are set on it.
            .Cols(1).Style = MyRowHeaderCellStyle
            .Cols(2).Style = MyMeasureCellStyle

            ' Assign headers
            .Item(0, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_CATEGORY
            ' Header captions are localized resources, written into row 0 at the column constants.
            .Item(0, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_ITEM
            .Item(0, FIELD_COLOR) = My.Resources.CubePlayerLocalization.ELEMENT_COLOR

            ' Allow cell merging
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free

            ' Indices 0 to 5 are the six fixed schemes named in the case comments, and each is
            ' read from the collection by index. Above 5, every stored scheme, below index Count,
            ' is read from the collection too. Only the user-defined entry at index Count shows
            ' mvarUserDefinedSchema.
            Select Case cboColorSchema.SelectedIndex

                ' Default schema
                Case 0
                    ' All six branches make the same call. Because it goes through
                    ' PrepareGrid(Integer), showing any of these entries also replaces the working
                    ' copy with a clone of the scheme shown.
                    PrepareGrid(cboColorSchema.SelectedIndex)

                    ' Warm schema
                Case 1
                    PrepareGrid(cboColorSchema.SelectedIndex)

                    ' Cold schema
                Case 2
                    PrepareGrid(cboColorSchema.SelectedIndex)

                    ' Black schema
                Case 3
                    PrepareGrid(cboColorSchema.SelectedIndex)

                    ' Multicolor schema
                Case 4
                    PrepareGrid(cboColorSchema.SelectedIndex)

                    ' Blue schema
                Case 5
                    PrepareGrid(cboColorSchema.SelectedIndex)

                    ' User defined schema
                Case Is > 5

                    ' Example: with 10 stored schemes, indexes 6 to 9 are read from the
                    ' collection, while index 10, the user-defined entry, shows the working scheme.
                    If cboColorSchema.SelectedIndex < FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count Then
                        ' A stored scheme: it is shown and cloned into the working copy, which
                        ' discards any colours picked for the previous working copy.
                        PrepareGrid(cboColorSchema.SelectedIndex)
                    Else
                        ' The user-defined entry shows the working copy without cloning it, so it
                        ' reflects the last stored scheme displayed plus any colours picked since.
                        ' If the working copy is Nothing, no rows are added and only the header
                        ' remains.
                        PrepareGrid(mvarUserDefinedSchema)
                    End If

            End Select


            ' Configure individual cells
            Dim MyColIndex As Integer
            ' Merging is enabled only on the category and item columns. With free merging, runs of
            ' equal adjacent text merge, so the two Background rows form one category cell and the
            ' fifty Data rows another, while the colour column stays one cell per row.
            For MyColIndex = 0 To 1
                .Cols(MyColIndex).AllowMerging = True
            Next

            'Refrescar la grid
            .Refresh()
            ' Redraw is restored only after all rows exist, so the grid paints once per rebuild.
            .Redraw = True

            ' Assign current row
            If .Rows.Count > 1 Then
                ' Row 1 is the first data row, the background. Making it current lets
                ' UpdateButtonStatus enable Select, which requires Row >= 1. With only the header,
                ' the current row is left as it is.
                .Row = 1
            End If

        End With

        ' Buttons are re-evaluated for the entry just shown; the early exit for no selection skips
        ' this call.
        UpdateButtonStatus()


    End Sub

    ''' <summary>
    ''' Fills the 52 colour rows from a given scheme object without touching mvarUserDefinedSchema.
    ''' It is called only for the user-defined entry, where the object passed is the working copy
    ''' itself. A Nothing scheme adds no rows.
    ''' </summary>
    Private Sub PrepareGrid(ByVal MySchema As QueryGraphColorSchema)

        If MySchema Is Nothing Then Exit Sub

        With Me.GridQueryResults

            ' Añadir el color del fondo
            .Rows.Count = .Rows.Count + 1
            ' Rows are appended by growing Rows.Count and writing to the new last index, so row
            ' numbers follow call order: this is row 1, plot area is row 2 and data point n is row
            ' n + 2.
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_BACKGROUND
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_ENTIRE_GRAPH
            ' The style name matches the schema property, so ButtonSelect_Click can map an edited
            ' cell back to BackgroundColor. The GetCellStyle overload chosen depends on the
            ' property's type, Integer OLE colour or Color.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("BackgroundColor", MySchema.BackgroundColor))

            ' Añadir el color del area gráfica
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_BACKGROUND
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_PLOT_AREA
            ' Plot area is row 2. It shares the Background category text with row 1, so the two
            ' merge in column 0.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("PlotAreaColor", MySchema.PlotAreaColor))

            ' Añadir el color del elemento de dato 1
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 1"
            ' Data point 1 is row 3. The item text is the localized data-point label with the
            ' number appended after a space.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint1Color", MySchema.DataPoint1Color))

            ' Añadir el color del elemento de dato 2
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 2"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint2Color", MySchema.DataPoint2Color))

            ' Añadir el color del elemento de dato 3
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 3"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint3Color", MySchema.DataPoint3Color))

            ' Añadir el color del elemento de dato 4
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 4"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint4Color", MySchema.DataPoint4Color))

            ' Añadir el color del elemento de dato 5
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 5"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint5Color", MySchema.DataPoint5Color))

            ' Añadir el color del elemento de dato 6
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 6"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint6Color", MySchema.DataPoint6Color))

            ' Añadir el color del elemento de dato 7
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 7"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint7Color", MySchema.DataPoint7Color))

            ' Añadir el color del elemento de dato 8
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 8"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint8Color", MySchema.DataPoint8Color))

            ' Añadir el color del elemento de dato 9
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 9"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint9Color", MySchema.DataPoint9Color))

            ' Añadir el color del elemento de dato 10
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 10"
            ' Data point 10 lands on row 12, that is 10 + 2.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint10Color", MySchema.DataPoint10Color))

            ' Añadir el color del elemento de dato 11
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 11"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint11Color", MySchema.DataPoint11Color))

            ' Añadir el color del elemento de dato 12
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 12"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint12Color", MySchema.DataPoint12Color))

            ' Añadir el color del elemento de dato 13
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 13"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint13Color", MySchema.DataPoint13Color))

            ' Añadir el color del elemento de dato 14
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 14"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint14Color", MySchema.DataPoint14Color))

            ' Añadir el color del elemento de dato 15
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 15"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint15Color", MySchema.DataPoint15Color))

            ' Añadir el color del elemento de dato 16
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 16"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint16Color", MySchema.DataPoint16Color))

            ' Añadir el color del elemento de dato 17
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 17"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint17Color", MySchema.DataPoint17Color))

            ' Añadir el color del elemento de dato 18
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 18"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint18Color", MySchema.DataPoint18Color))

            ' Añadir el color del elemento de dato 19
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 19"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint19Color", MySchema.DataPoint19Color))

            ' Añadir el color del elemento de dato 20
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 20"
            ' Row 22 for data point 20. The style names keep the DataPointNColor pattern that
            ' ButtonSelect_Click matches case by case.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint20Color", MySchema.DataPoint20Color))

            ' Añadir el color del elemento de dato 21
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 21"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint21Color", MySchema.DataPoint21Color))

            ' Añadir el color del elemento de dato 22
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 22"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint22Color", MySchema.DataPoint22Color))

            ' Añadir el color del elemento de dato 23
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 23"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint23Color", MySchema.DataPoint23Color))

            ' Añadir el color del elemento de dato 24
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 24"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint24Color", MySchema.DataPoint24Color))

            ' Añadir el color del elemento de dato 25
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 25"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint25Color", MySchema.DataPoint25Color))

            ' Añadir el color del elemento de dato 26
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 26"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint26Color", MySchema.DataPoint26Color))

            ' Añadir el color del elemento de dato 27
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 27"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint27Color", MySchema.DataPoint27Color))

            ' Añadir el color del elemento de dato 28
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 28"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint28Color", MySchema.DataPoint28Color))

            ' Añadir el color del elemento de dato 29
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 29"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint29Color", MySchema.DataPoint29Color))

            ' Añadir el color del elemento de dato 30
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 30"
            ' Row 32 for data point 30.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint30Color", MySchema.DataPoint30Color))

            ' Añadir el color del elemento de dato 31
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 31"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint31Color", MySchema.DataPoint31Color))

            ' Añadir el color del elemento de dato 32
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 32"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint32Color", MySchema.DataPoint32Color))

            ' Añadir el color del elemento de dato 33
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 33"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint33Color", MySchema.DataPoint33Color))

            ' Añadir el color del elemento de dato 34
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 34"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint34Color", MySchema.DataPoint34Color))

            ' Añadir el color del elemento de dato 35
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 35"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint35Color", MySchema.DataPoint35Color))

            ' Añadir el color del elemento de dato 36
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 36"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint36Color", MySchema.DataPoint36Color))

            ' Añadir el color del elemento de dato 37
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 37"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint37Color", MySchema.DataPoint37Color))

            ' Añadir el color del elemento de dato 38
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 38"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint38Color", MySchema.DataPoint38Color))

            ' Añadir el color del elemento de dato 39
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 39"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint39Color", MySchema.DataPoint39Color))

            ' Añadir el color del elemento de dato 40
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 40"
            ' Row 42 for data point 40.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint40Color", MySchema.DataPoint40Color))

            ' Añadir el color del elemento de dato 41
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 41"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint41Color", MySchema.DataPoint41Color))

            ' Añadir el color del elemento de dato 42
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 42"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint42Color", MySchema.DataPoint42Color))

            ' Añadir el color del elemento de dato 43
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 43"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint43Color", MySchema.DataPoint43Color))

            ' Añadir el color del elemento de dato 44
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 44"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint44Color", MySchema.DataPoint44Color))

            ' Añadir el color del elemento de dato 45
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 45"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint45Color", MySchema.DataPoint45Color))

            ' Añadir el color del elemento de dato 46
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 46"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint46Color", MySchema.DataPoint46Color))

            ' Añadir el color del elemento de dato 47
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 47"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint47Color", MySchema.DataPoint47Color))

            ' Añadir el color del elemento de dato 48
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 48"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint48Color", MySchema.DataPoint48Color))

            ' Añadir el color del elemento de dato 49
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 49"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint49Color", MySchema.DataPoint49Color))

            ' Añadir el color del elemento de dato 50
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 50"
            ' Data point 50 is the last row, 52; with the header the grid now has 53 rows.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint50Color", MySchema.DataPoint50Color))

        End With

    End Sub

    ''' <summary>
    ''' Looks up a stored scheme by combo index, replaces the working copy with a clone of it, and
    ''' fills the same 52 rows as the other overload. It returns without adding rows, and without
    ''' touching the working copy, when the collection is missing or empty or the item is Nothing.
    ''' </summary>
    Private Sub PrepareGrid(ByVal MyIndex As Integer)
        Dim MySchema As QueryGraphColorSchema = Nothing

        ' Each level of the null and count checks exits quietly; when nothing is found the grid
        ' keeps only its header row.
        If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then
            If FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                ' The index is passed to the collection as it is. InitialiseGrid sends here
                ' indexes 0 to 5 and any index above 5 that is below Count.
                If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Item(MyIndex) Is Nothing Then
                    MySchema = FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Item(MyIndex)
                End If
            End If
        End If

        If MySchema Is Nothing Then
            Exit Sub
        End If

        ' The working copy is taken from Clone rather than from the stored reference. It is
        ' replaced on every display of a stored entry, so switching to another stored entry
        ' discards colours picked for the previous working copy.
        mvarUserDefinedSchema = MySchema.Clone

        With Me.GridQueryResults

            ' Añadir el color del fondo
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_BACKGROUND
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_ENTIRE_GRAPH
            ' From here the body mirrors the other overload. Both must use the same style names,
            ' since ButtonSelect_Click maps by name; the order only decides which row each item
            ' occupies.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("BackgroundColor", MySchema.BackgroundColor))

            ' Añadir el color del area gráfica
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_BACKGROUND
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_PLOT_AREA
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("PlotAreaColor", MySchema.PlotAreaColor))

            ' Añadir el color del elemento de dato 1
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 1"
            ' Data point 1 is on row 3 here as well.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint1Color", MySchema.DataPoint1Color))

            ' Añadir el color del elemento de dato 2
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 2"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint2Color", MySchema.DataPoint2Color))

            ' Añadir el color del elemento de dato 3
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 3"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint3Color", MySchema.DataPoint3Color))

            ' Añadir el color del elemento de dato 4
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 4"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint4Color", MySchema.DataPoint4Color))

            ' Añadir el color del elemento de dato 5
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 5"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint5Color", MySchema.DataPoint5Color))

            ' Añadir el color del elemento de dato 6
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 6"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint6Color", MySchema.DataPoint6Color))

            ' Añadir el color del elemento de dato 7
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 7"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint7Color", MySchema.DataPoint7Color))

            ' Añadir el color del elemento de dato 8
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 8"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint8Color", MySchema.DataPoint8Color))

            ' Añadir el color del elemento de dato 9
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 9"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint9Color", MySchema.DataPoint9Color))

            ' Añadir el color del elemento de dato 10
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 10"
            ' Row 12 for data point 10.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint10Color", MySchema.DataPoint10Color))

            ' Añadir el color del elemento de dato 11
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 11"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint11Color", MySchema.DataPoint11Color))

            ' Añadir el color del elemento de dato 12
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 12"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint12Color", MySchema.DataPoint12Color))

            ' Añadir el color del elemento de dato 13
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 13"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint13Color", MySchema.DataPoint13Color))

            ' Añadir el color del elemento de dato 14
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 14"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint14Color", MySchema.DataPoint14Color))

            ' Añadir el color del elemento de dato 15
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 15"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint15Color", MySchema.DataPoint15Color))

            ' Añadir el color del elemento de dato 16
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 16"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint16Color", MySchema.DataPoint16Color))

            ' Añadir el color del elemento de dato 17
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 17"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint17Color", MySchema.DataPoint17Color))

            ' Añadir el color del elemento de dato 18
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 18"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint18Color", MySchema.DataPoint18Color))

            ' Añadir el color del elemento de dato 19
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 19"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint19Color", MySchema.DataPoint19Color))

            ' Añadir el color del elemento de dato 20
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 20"
            ' Row 22 for data point 20.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint20Color", MySchema.DataPoint20Color))

            ' Añadir el color del elemento de dato 21
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 21"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint21Color", MySchema.DataPoint21Color))

            ' Añadir el color del elemento de dato 22
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 22"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint22Color", MySchema.DataPoint22Color))

            ' Añadir el color del elemento de dato 23
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 23"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint23Color", MySchema.DataPoint23Color))

            ' Añadir el color del elemento de dato 24
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 24"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint24Color", MySchema.DataPoint24Color))

            ' Añadir el color del elemento de dato 25
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 25"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint25Color", MySchema.DataPoint25Color))

            ' Añadir el color del elemento de dato 26
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 26"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint26Color", MySchema.DataPoint26Color))

            ' Añadir el color del elemento de dato 27
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 27"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint27Color", MySchema.DataPoint27Color))

            ' Añadir el color del elemento de dato 28
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 28"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint28Color", MySchema.DataPoint28Color))

            ' Añadir el color del elemento de dato 29
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 29"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint29Color", MySchema.DataPoint29Color))

            ' Añadir el color del elemento de dato 30
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 30"
            ' Row 32 for data point 30. The cells read MySchema, the stored scheme, while later
            ' edits go to the clone in mvarUserDefinedSchema.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint30Color", MySchema.DataPoint30Color))

            ' Añadir el color del elemento de dato 31
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 31"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint31Color", MySchema.DataPoint31Color))

            ' Añadir el color del elemento de dato 32
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 32"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint32Color", MySchema.DataPoint32Color))

            ' Añadir el color del elemento de dato 33
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 33"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint33Color", MySchema.DataPoint33Color))

            ' Añadir el color del elemento de dato 34
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 34"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint34Color", MySchema.DataPoint34Color))

            ' Añadir el color del elemento de dato 35
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 35"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint35Color", MySchema.DataPoint35Color))

            ' Añadir el color del elemento de dato 36
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 36"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint36Color", MySchema.DataPoint36Color))

            ' Añadir el color del elemento de dato 37
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 37"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint37Color", MySchema.DataPoint37Color))

            ' Añadir el color del elemento de dato 38
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 38"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint38Color", MySchema.DataPoint38Color))

            ' Añadir el color del elemento de dato 39
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 39"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint39Color", MySchema.DataPoint39Color))

            ' Añadir el color del elemento de dato 40
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 40"
            ' Row 42 for data point 40.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint40Color", MySchema.DataPoint40Color))

            ' Añadir el color del elemento de dato 41
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 41"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint41Color", MySchema.DataPoint41Color))

            ' Añadir el color del elemento de dato 42
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 42"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint42Color", MySchema.DataPoint42Color))

            ' Añadir el color del elemento de dato 43
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 43"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint43Color", MySchema.DataPoint43Color))

            ' Añadir el color del elemento de dato 44
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 44"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint44Color", MySchema.DataPoint44Color))

            ' Añadir el color del elemento de dato 45
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 45"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint45Color", MySchema.DataPoint45Color))

            ' Añadir el color del elemento de dato 46
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 46"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint46Color", MySchema.DataPoint46Color))

            ' Añadir el color del elemento de dato 47
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 47"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint47Color", MySchema.DataPoint47Color))

            ' Añadir el color del elemento de dato 48
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 48"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint48Color", MySchema.DataPoint48Color))

            ' Añadir el color del elemento de dato 49
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 49"
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint49Color", MySchema.DataPoint49Color))

            ' Añadir el color del elemento de dato 50
            .Rows.Count = .Rows.Count + 1
            .Item(.Rows.Count - 1, FIELD_CATEGORY) = My.Resources.CubePlayerLocalization.ELEMENT_DATA
            .Item(.Rows.Count - 1, FIELD_ITEM) = My.Resources.CubePlayerLocalization.ELEMENT_DATA_POINT + " 50"
            ' Last row, 52, for data point 50.
            .SetCellStyle(.Rows.Count - 1, FIELD_COLOR, GetCellStyle("DataPoint50Color", MySchema.DataPoint50Color))

        End With

    End Sub

    ''' <summary>
    ''' Returns the grid style named MyStyleName with its back colour set from an OLE colour
    ''' integer, creating the style the first time the name is seen. Styles are looked up by name,
    ''' so a second call with the same name reuses and recolours the one style object rather than
    ''' adding another.
    ''' </summary>
    Private Function GetCellStyle(ByVal MyStyleName As String, ByVal MyStyle As Integer) As C1.Win.C1FlexGrid.CellStyle

        ' Añadir el estilo si no existe
        If Me.GridQueryResults.Styles.Contains(MyStyleName) Then
            ' OLE colours keep red in the low byte: FromOle(255) gives pure red and
            ' FromOle(&HFF0000) gives pure blue.
            Me.GridQueryResults.Styles.Item(MyStyleName).BackColor = Drawing.ColorTranslator.FromOle(MyStyle)
            Return Me.GridQueryResults.Styles(MyStyleName)
        End If

        ' First use of this name in the grid's style collection.
        Me.GridQueryResults.Styles.Add(MyStyleName)
        Me.GridQueryResults.Styles.Item(MyStyleName).BackColor = Drawing.ColorTranslator.FromOle(MyStyle)

        Return Me.GridQueryResults.Styles(MyStyleName)

    End Function

    ''' <summary>
    ''' Same lookup-or-create as the Integer overload, for properties that already hold a Color; the
    ''' colour is assigned as given.
    ''' </summary>
    Private Function GetCellStyle(ByVal MyStyleName As String, ByVal MyStyleColor As Drawing.Color) As C1.Win.C1FlexGrid.CellStyle

        ' Añadir el estilo si no existe
        If Me.GridQueryResults.Styles.Contains(MyStyleName) Then
            Me.GridQueryResults.Styles.Item(MyStyleName).BackColor = MyStyleColor
            Return Me.GridQueryResults.Styles(MyStyleName)
        End If

        Me.GridQueryResults.Styles.Add(MyStyleName)
        Me.GridQueryResults.Styles.Item(MyStyleName).BackColor = MyStyleColor

        Return Me.GridQueryResults.Styles(MyStyleName)

    End Function

    ''' <summary>
    ''' Recomputes which controls are usable for the current combo entry. Everything is first
    ''' disabled and the name box locked. The user-defined entry (index Count) unlocks the name box,
    ''' Save when the trimmed name is not empty, and Select when a data row is current. A stored
    ''' entry enables Default and Export, plus Delete from index 6 on. Example: with 8 stored
    ''' schemes, index 8 allows editing, index 7 allows Default, Export and Delete, and index 3 only
    ''' Default and Export.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Me.ButtonDefault.Enabled = False
        Me.ButtonSave.Enabled = False
        Me.ButtonSelect.Enabled = False
        Me.ButtonExport.Enabled = False
        ' Locked by default; only the user-defined entry lets the user type a name.
        Me.TextBoxSchemaName.ReadOnly = True
        Me.ButtonDelete.Enabled = False

        ' Equality with Count identifies the user-defined entry, which InitialiseControlState
        ' appends last.
        If Me.cboColorSchema.SelectedIndex = FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count Then
            Me.TextBoxSchemaName.ReadOnly = False
            ' A name made only of spaces counts as empty; ButtonSave_Click trims the stored name
            ' the same way.
            If Me.TextBoxSchemaName.Text.Trim.Length > 0 Then Me.ButtonSave.Enabled = True
            If Me.GridQueryResults.Rows.Count > 1 Then
                ' Row 0 is the header, so picking a colour requires a data row to be current.
                If Me.GridQueryResults.Row >= 1 Then
                    Me.ButtonSelect.Enabled = True
                End If
            End If
        Else
            ' A typed name is discarded when leaving the user-defined entry. If the box held text,
            ' the TextChanged this raises re-enters this method once, and the box is then already
            ' empty.
            Me.TextBoxSchemaName.Text = ""
            ' Stored entries run from index 0 to Count - 1.
            If Me.cboColorSchema.SelectedIndex >= 0 Then
                Me.ButtonDefault.Enabled = True
                Me.ButtonExport.Enabled = True
                ' The first six entries cannot be deleted from here; Delete is offered only for
                ' later stored entries.
                If Me.cboColorSchema.SelectedIndex >= 6 Then Me.ButtonDelete.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the grid whenever the selected entry changes, by the user or by code, while
    ''' mvarFirstPass allows it. A -1 index, meaning no selection, is ignored.
    ''' </summary>
    Private Sub cboColorSchema_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboColorSchema.SelectedIndexChanged
        If Not mvarFirstPass Then Exit Sub
        If cboColorSchema.SelectedIndex >= 0 Then
            InitialiseGrid()
        End If

    End Sub

    ''' <summary>
    ''' Keeps Save in step with the name box as the user types.
    ''' </summary>
    Private Sub TextBoxSchemaName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxSchemaName.TextChanged
        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Deletes the selected stored scheme through CPConfiguration unless it is the current default,
    ''' which brings up a warning instead. The scheme to delete is found again in the collection by
    ''' a case-insensitive name match. On success the combo is refilled.
    ''' </summary>
    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
        Dim MyFound As Boolean = False
        Dim MySchema As QueryGraphColorSchema
        Dim MyWorkSchema As String = String.Empty

        MySchema = Nothing
        If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then
            If FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                If Me.cboColorSchema.SelectedIndex >= 0 Then
                    ' Delete is enabled only on stored entries, so the index read here is below
                    ' Count.
                    MySchema = FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Item(Me.cboColorSchema.SelectedIndex)
                End If
            End If
        End If

        ' Nothing happens without a scheme, a name to match on, or a configuration object to
        ' delete through.
        If MySchema Is Nothing Then Exit Sub
        If MySchema.ItemName.Equals(String.Empty) Then Exit Sub
        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub

        ' Deleting the scheme flagged as default is refused with a message, and nothing is
        ' changed.
        If MySchema.IsDefault Then
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00044_ERROR_SCHEMA, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The name is kept apart because the loop below reuses MySchema as its loop variable.
        MyWorkSchema = MySchema.ItemName

        If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then
            If FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                ' After Exit For, MySchema holds the first scheme whose name matches ignoring
                ' case, which may be an earlier entry than the selected one if two names differ
                ' only in case. Without a match the loop variable is left on the last item, hence
                ' the MyFound check.
                For Each MySchema In FormMain.MainForm.SolutionClient.QueryGraphColorSchemas
                    If MySchema.ItemName.ToUpper.Equals(MyWorkSchema.ToUpper) Then
                        MyFound = True
                        Exit For
                    End If
                Next
            End If
        End If

        ' Without a match nothing is deleted.
        If Not MyFound Then Exit Sub

        ' The refill reads the shared collection as it stands after the delete call.
        If FormMain.MainForm.CPConfiguration.DeleteGraphColorSchema(MySchema) Then
            ' Refilling resets the combo to index 0 and, with mvarFirstPass set, rebuilds the
            ' grid, so the working copy becomes a clone of the first stored scheme.
            InitialiseControlState()
        End If

    End Sub

    ''' <summary>
    ''' Makes the selected stored scheme the default. The name goes to
    ''' CPConfiguration.GraphDefaultColorSchemaName; then IsDefault is cleared on every scheme in
    ''' the collection and set on the first one whose name matches ignoring case, so at most one
    ''' scheme is left flagged.
    ''' </summary>
    Private Sub ButtonDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDefault.Click
        Dim MyFound As Boolean = False
        Dim MySchema As QueryGraphColorSchema
        Dim MyWorkSchema As String = String.Empty

        MySchema = Nothing
        If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then
            If FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                If Me.cboColorSchema.SelectedIndex >= 0 Then
                    ' Default is enabled only for stored entries, so the index is below Count
                    ' here.
                    MySchema = FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Item(Me.cboColorSchema.SelectedIndex)
                End If
            End If
        End If

        If MySchema Is Nothing Then Exit Sub
        If MySchema.ItemName.Equals(String.Empty) Then Exit Sub
        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
        ' The configuration name is written before the collection search, so it is set even if no
        ' match is found afterwards.
        FormMain.MainForm.CPConfiguration.GraphDefaultColorSchemaName = MySchema.ItemName

        MyWorkSchema = MySchema.ItemName

        If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then
            If FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                For Each MySchema In FormMain.MainForm.SolutionClient.QueryGraphColorSchemas
                    If MySchema.ItemName.ToUpper.Equals(MyWorkSchema.ToUpper) Then
                        MyFound = True
                        Exit For
                    End If
                Next
            End If
        End If

        If MyFound Then

            ' Eliminar la marca Default de todos
            For Each MySchema In FormMain.MainForm.SolutionClient.QueryGraphColorSchemas
                ' Two passes: clearing every flag first makes sure the previous default loses its
                ' mark, even though the second pass stops at the first match.
                MySchema.IsDefault = False
            Next

            For Each MySchema In FormMain.MainForm.SolutionClient.QueryGraphColorSchemas
                If MySchema.ItemName.ToUpper.Equals(MyWorkSchema.ToUpper) Then
                    ' The match is by name ignoring case, so the flag lands on the first such
                    ' scheme even when the selected one is a later case variant.
                    MySchema.IsDefault = True
                    ' The label is updated here at once; otherwise InitialiseControlState would
                    ' show the new default only on the next refill.
                    Me.TextBoxDefault.Text = MySchema.ItemName
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Stores the working copy under the typed name. It refuses names already in the collection
    ''' ignoring case, saves through CPConfiguration, adds a clone to the shared collection, refills
    ''' the combo and selects the new entry. Nothing happens if there is no working copy or no
    ''' configuration.
    ''' </summary>
    Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSave.Click
        Dim MyFound As Boolean = False
        Dim MyPos As Integer = -1
        Dim MySchema As QueryGraphColorSchema

        ' Buscar si existe un esquema con el mismo nombre
        If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then
            If FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                For Each MySchema In FormMain.MainForm.SolutionClient.QueryGraphColorSchemas
                    ' Case-insensitive: a typed name of blue clashes with a stored Blue.
                    If MySchema.ItemName.ToUpper.Equals(Me.TextBoxSchemaName.Text.ToUpper) Then
                        MyFound = True
                        Exit For
                    End If
                Next
            End If
        End If

        If MyFound Then
            ' On a clash nothing is saved and the typed name stays in the box.
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00044_ERROR_SCHEMA_NAME, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' With no working copy there is nothing to store; this happens when no stored scheme has
        ' been displayed yet.
        If mvarUserDefinedSchema Is Nothing Then Exit Sub
        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub

        'Asignar el nombre del esquema
        mvarUserDefinedSchema.ItemName = Me.TextBoxSchemaName.Text.Trim()
        ' The working copy itself is what gets persisted; the collection receives the object
        ' returned by Clone, not the working copy.
        If FormMain.MainForm.CPConfiguration.SaveGraphColorSchema(mvarUserDefinedSchema) Then
            MySchema = mvarUserDefinedSchema.Clone
            MySchema.ItemName = mvarUserDefinedSchema.ItemName
            ' Adding at the end puts the new scheme just before the user-defined entry once the
            ' combo is refilled. With 7 schemes before saving, it lands at index 7 and the
            ' user-defined entry moves to 8.
            FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Add(MySchema)

            ' The refill runs with the gate closed, so selecting index 0 does not rebuild the grid
            ' and replace the working copy before the new entry is chosen.
            mvarFirstPass = False
            InitialiseControlState()
            mvarFirstPass = True

            ' Found by reference, so this is the clone's own position.
            MyPos = FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.IndexOf(MySchema)

            Try
                ' Selecting the new entry with the gate open rebuilds the grid through
                ' PrepareGrid(Integer), which clones the saved scheme into the working copy. Any
                ' exception raised along that chain is swallowed.
                If MyPos >= 0 Then cboColorSchema.SelectedIndex = MyPos
            Catch ex As Exception

            End Try

            ' This second refill leaves index 0 selected again and, with the gate open, rebuilds
            ' the grid for the first entry.
            InitialiseControlState()
        End If


    End Sub

    ''' <summary>
    ''' Opens the colour picker on the current row's colour cell. On OK it writes the chosen colour
    ''' both to that cell's style, which recolours the swatch at once, and to the matching property
    ''' of the working copy. It is reachable only from the user-defined entry, since
    ''' UpdateButtonStatus enables Select nowhere else.
    ''' </summary>
    Private Sub ButtonSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelect.Click
        Dim MyCellStyle As C1.Win.C1FlexGrid.CellStyle

        ' Guards only against a grid with no rows at all; after a build the header row keeps Count
        ' at 1 or more.
        If Me.GridQueryResults.Rows.Count <= 0 Then Exit Sub

        Try
            ' The style returned is the per-property style PrepareGrid assigned, so its Name
            ' identifies the schema property behind the row.
            MyCellStyle = Me.GridQueryResults.GetCellStyle(Me.GridQueryResults.Row, FIELD_COLOR)
            If MyCellStyle Is Nothing Then Exit Sub

            Me.DialogSelectColor.ShowHelp = True
            ' The picker opens on the cell's current colour.
            Me.DialogSelectColor.Color = MyCellStyle.BackColor
            If Me.DialogSelectColor.ShowDialog = DialogResult.OK Then
                ' Changing the shared named style recolours the swatch immediately; each style
                ' name is used by a single cell, so no other row changes.
                MyCellStyle.BackColor = Me.DialogSelectColor.Color
                If Not mvarUserDefinedSchema Is Nothing Then
                    Dim MyStyleName As String = MyCellStyle.Name
                    ' Maps the style name back to a property. Row r from 3 on is data point r - 2,
                    ' so choosing a colour on row 52 updates DataPoint50Color. A name outside
                    ' these 52 cases changes the cell but not the working copy.
                    Select Case MyStyleName
                        Case "BackgroundColor"
                            mvarUserDefinedSchema.BackgroundColor = MyCellStyle.BackColor

                        Case "PlotAreaColor"
                            mvarUserDefinedSchema.PlotAreaColor = MyCellStyle.BackColor

                        Case "DataPoint1Color"
                            mvarUserDefinedSchema.DataPoint1Color = MyCellStyle.BackColor

                        Case "DataPoint2Color"
                            mvarUserDefinedSchema.DataPoint2Color = MyCellStyle.BackColor

                        Case "DataPoint3Color"
                            mvarUserDefinedSchema.DataPoint3Color = MyCellStyle.BackColor

                        Case "DataPoint4Color"
                            mvarUserDefinedSchema.DataPoint4Color = MyCellStyle.BackColor

                        Case "DataPoint5Color"
                            mvarUserDefinedSchema.DataPoint5Color = MyCellStyle.BackColor

                        Case "DataPoint6Color"
                            mvarUserDefinedSchema.DataPoint6Color = MyCellStyle.BackColor

                        Case "DataPoint7Color"
                            mvarUserDefinedSchema.DataPoint7Color = MyCellStyle.BackColor

                        Case "DataPoint8Color"
                            mvarUserDefinedSchema.DataPoint8Color = MyCellStyle.BackColor

                        Case "DataPoint9Color"
                            mvarUserDefinedSchema.DataPoint9Color = MyCellStyle.BackColor

                        Case "DataPoint10Color"
                            mvarUserDefinedSchema.DataPoint10Color = MyCellStyle.BackColor

                        Case "DataPoint11Color"
                            mvarUserDefinedSchema.DataPoint11Color = MyCellStyle.BackColor

                        Case "DataPoint12Color"
                            mvarUserDefinedSchema.DataPoint12Color = MyCellStyle.BackColor

                        Case "DataPoint13Color"
                            mvarUserDefinedSchema.DataPoint13Color = MyCellStyle.BackColor

                        Case "DataPoint14Color"
                            mvarUserDefinedSchema.DataPoint14Color = MyCellStyle.BackColor

                        Case "DataPoint15Color"
                            mvarUserDefinedSchema.DataPoint15Color = MyCellStyle.BackColor

                        Case "DataPoint16Color"
                            mvarUserDefinedSchema.DataPoint16Color = MyCellStyle.BackColor

                        Case "DataPoint17Color"
                            mvarUserDefinedSchema.DataPoint17Color = MyCellStyle.BackColor

                        Case "DataPoint18Color"
                            mvarUserDefinedSchema.DataPoint18Color = MyCellStyle.BackColor

                        Case "DataPoint19Color"
                            mvarUserDefinedSchema.DataPoint19Color = MyCellStyle.BackColor

                        Case "DataPoint20Color"
                            mvarUserDefinedSchema.DataPoint20Color = MyCellStyle.BackColor

                        Case "DataPoint21Color"
                            mvarUserDefinedSchema.DataPoint21Color = MyCellStyle.BackColor

                        Case "DataPoint22Color"
                            mvarUserDefinedSchema.DataPoint22Color = MyCellStyle.BackColor

                        Case "DataPoint23Color"
                            mvarUserDefinedSchema.DataPoint23Color = MyCellStyle.BackColor

                        Case "DataPoint24Color"
                            mvarUserDefinedSchema.DataPoint24Color = MyCellStyle.BackColor

                        Case "DataPoint25Color"
                            mvarUserDefinedSchema.DataPoint25Color = MyCellStyle.BackColor

                        Case "DataPoint26Color"
                            mvarUserDefinedSchema.DataPoint26Color = MyCellStyle.BackColor

                        Case "DataPoint27Color"
                            mvarUserDefinedSchema.DataPoint27Color = MyCellStyle.BackColor

                        Case "DataPoint28Color"
                            mvarUserDefinedSchema.DataPoint28Color = MyCellStyle.BackColor

                        Case "DataPoint29Color"
                            mvarUserDefinedSchema.DataPoint29Color = MyCellStyle.BackColor

                        Case "DataPoint30Color"
                            mvarUserDefinedSchema.DataPoint30Color = MyCellStyle.BackColor

                        Case "DataPoint31Color"
                            mvarUserDefinedSchema.DataPoint31Color = MyCellStyle.BackColor

                        Case "DataPoint32Color"
                            mvarUserDefinedSchema.DataPoint32Color = MyCellStyle.BackColor

                        Case "DataPoint33Color"
                            mvarUserDefinedSchema.DataPoint33Color = MyCellStyle.BackColor

                        Case "DataPoint34Color"
                            mvarUserDefinedSchema.DataPoint34Color = MyCellStyle.BackColor

                        Case "DataPoint35Color"
                            mvarUserDefinedSchema.DataPoint35Color = MyCellStyle.BackColor

                        Case "DataPoint36Color"
                            mvarUserDefinedSchema.DataPoint36Color = MyCellStyle.BackColor

                        Case "DataPoint37Color"
                            mvarUserDefinedSchema.DataPoint37Color = MyCellStyle.BackColor

                        Case "DataPoint38Color"
                            mvarUserDefinedSchema.DataPoint38Color = MyCellStyle.BackColor

                        Case "DataPoint39Color"
                            mvarUserDefinedSchema.DataPoint39Color = MyCellStyle.BackColor

                        Case "DataPoint40Color"
                            mvarUserDefinedSchema.DataPoint40Color = MyCellStyle.BackColor

                        Case "DataPoint41Color"
                            mvarUserDefinedSchema.DataPoint41Color = MyCellStyle.BackColor

                        Case "DataPoint42Color"
                            mvarUserDefinedSchema.DataPoint42Color = MyCellStyle.BackColor

                        Case "DataPoint43Color"
                            mvarUserDefinedSchema.DataPoint43Color = MyCellStyle.BackColor

                        Case "DataPoint44Color"
                            mvarUserDefinedSchema.DataPoint44Color = MyCellStyle.BackColor

                        Case "DataPoint45Color"
                            mvarUserDefinedSchema.DataPoint45Color = MyCellStyle.BackColor

                        Case "DataPoint46Color"
                            mvarUserDefinedSchema.DataPoint46Color = MyCellStyle.BackColor

                        Case "DataPoint47Color"
                            mvarUserDefinedSchema.DataPoint47Color = MyCellStyle.BackColor

                        Case "DataPoint48Color"
                            mvarUserDefinedSchema.DataPoint48Color = MyCellStyle.BackColor

                        Case "DataPoint49Color"
                            mvarUserDefinedSchema.DataPoint49Color = MyCellStyle.BackColor

                        Case "DataPoint50Color"
                            mvarUserDefinedSchema.DataPoint50Color = MyCellStyle.BackColor

                    End Select

                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Moves the grid's current cell to where the mouse was released, skipping the header row and
    ''' the category column. MouseRow and MouseCol are -1 outside any cell, so releases off the
    ''' cells are ignored as well.
    ''' </summary>
    Private Sub C1FlexSubstitutionList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults.MouseUp
        Dim MyRow As Integer
        Dim MyCol As Integer

        MyRow = Me.GridQueryResults.MouseRow
        MyCol = Me.GridQueryResults.MouseCol

        If MyRow <= 0 Then Exit Sub
        If MyCol <= 0 Then Exit Sub

        ' Setting Row here is what Select later reads; the buttons are not re-evaluated on this
        ' path.
        Me.GridQueryResults.Row = MyRow
        Me.GridQueryResults.Col = MyCol

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the whole dialog, made possible by KeyPreview: Enter acts as OK when
    ''' OK is enabled, and Escape acts as Cancel.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter
                If Not Me.ButtonOk.Enabled Then Exit Sub
                ' The override is called directly with no sender, the same path a click on OK
                ' takes.
                Me.OnButtonOkClick(Nothing, EventArgs.Empty)

            Case Keys.Escape
                ' Escape is not checked against any enabled state before cancelling.
                Me.OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select

    End Sub

#End Region 'Rellenar la lista de sustituciones en el tab order

#Region " Menú "

    ''' <summary>
    ''' Exports the selected stored scheme through ExportGraphStyleToCatalog on the main form. The
    ''' menu opens only from an enabled Export button, which UpdateButtonStatus enables just for
    ''' stored entries, so the index read here is below Count.
    ''' </summary>
    Private Sub MenuExportMyCatalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExportMyCatalog.Click
        Dim MyStyle As QueryGraphColorSchema = Nothing

        If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then
            If FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                If Me.cboColorSchema.SelectedIndex >= 0 Then
                    MyStyle = FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Item(Me.cboColorSchema.SelectedIndex)
                End If
            End If
        End If

        ' Schemes without a name are not exported.
        If MyStyle Is Nothing Then Exit Sub
        If MyStyle.ItemName.Equals(String.Empty) Then Exit Sub

        FormMain.MainForm.ExportGraphStyleToCatalog(MyStyle)

    End Sub

    ''' <summary>
    ''' Same lookup and guards as the catalog export, sending the scheme to
    ''' ExportGraphStyleToMasterCatalog instead. This menu item is enabled only when the main form
    ''' reports a master licence.
    ''' </summary>
    Private Sub MenuExportMasterCatalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExportMasterCatalog.Click
        Dim MyStyle As QueryGraphColorSchema = Nothing

        If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then
            If FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                If Me.cboColorSchema.SelectedIndex >= 0 Then
                    MyStyle = FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Item(Me.cboColorSchema.SelectedIndex)
                End If
            End If
        End If

        If MyStyle Is Nothing Then Exit Sub
        If MyStyle.ItemName.Equals(String.Empty) Then Exit Sub

        FormMain.MainForm.ExportGraphStyleToMasterCatalog(MyStyle)

    End Sub

    ''' <summary>
    ''' Opens the export popup at the click point with either the left or the right mouse button.
    ''' </summary>
    Private Sub OnButtonExportMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonExport.MouseDown
        Dim MyPoint As Drawing.Point

        ' A disabled button offers no popup, which keeps the export menu away from the
        ' user-defined entry.
        If Not ButtonExport.Enabled Then Exit Sub
        ' Recomputed before each showing, so a licence change on the main form is picked up the
        ' next time the menu opens.
        MenuExportMasterCatalog.Enabled = FormMain.MainForm.IsMasterLicence

        Select Case e.Button
            Case MouseButtons.Left, MouseButtons.Right
                MyPoint = New Point(e.X, e.Y)
                ' The click point is in button coordinates, so it is converted to screen
                ' coordinates before the menu is shown.
                PopupMenu.Show(ButtonExport.PointToScreen(MyPoint))
        End Select

    End Sub

#End Region 'Menu

End Class
End Namespace
