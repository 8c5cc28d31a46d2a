' Dispatches each general property change to its action, and builds and runs local cube statements
' through ADOMD.NET. Many formatting and layout settings are forwarded unchanged to
' OnQueryDesignerDataSource with RowDataSource. RunQuery and the results commands drive the
' CubePlayerTableSource held in CubePlayerResultsTableSource. Local cube creation and editing
' share LOCAL_CUBE_Create; LOCAL_CUBE_Edit sets the LOCAL_CUBE_DO_EDIT field around that call, so
' one routine serves both paths. Form fields such as LOCAL_CUBE_PATH, LOCAL_CUBE_FILE_NAME,
' LOCAL_CUBE_NAME and the error flags carry values between these calls and from one run to the
' next.
#Region "Option + Imports"

Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ModifiedCells

Imports GarroTix.Forms.MSOlap80.Common
Imports GarroTix.Forms.MSOlap80.Dependence

Imports GarroTix.Languages.MSOlap80.InteropAdomd

#End Region

Namespace Forms.MSOlap80.InteropAdomd

    Partial Public Class FormQueryDesignerSource
        Inherits FormQueryResultsSource

#Region " MDI Child "

#Region "IsItEditLocalCube"

#Region "Panel Cell Properties, Load and Close"
#End Region

#Region "Panel Cell Properties, Save and Create New"
#End Region

#Region "Panel Cell Properties, Save and Edinting Local Cube"

#End Region

#End Region

#Region "Panel Cell Properties, Save and Edinting Local Cube"
#End Region

#Region "LOCAL_CUBE_MDX_HAS_ERRORS_String"
#End Region

#Region " Overloads / Overrides"

        ''' <summary>
        ''' Routes one GeneralPropertyEnum value to its action. The two image lists are passed only
        ''' to the cell properties dialog. No case in this body reads LocalCubeMDX, so only an
        ''' override of this Overridable method can act on it, for example when LOCAL_CUBE_Create
        ''' passes EditLocalCube with the prepared statement.
        ''' </summary>
        Protected Overridable Overloads Sub OnGeneralPropertyChanged(
           ByVal MyProperty As GeneralPropertyEnum _
           , Optional ByVal LocalCubeMDX As String = "" _
           , Optional ByVal FormImageList16 As ImageList = Nothing _
           , Optional ByVal FormImageListOLAP16 As ImageList = Nothing _
        )

            ' Values with no case here, EditLocalCube among them, pass through the Select with no
            ' action in this method.
            Select Case MyProperty

                ' Each font style toggle maps one to one onto the
                ' QueryDesignerDataSource.PropertyEnum member of the same name and is applied to
                ' RowDataSource; the other formatting cases below follow the same pattern.
                Case GeneralPropertyEnum.FontBold
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.FontBold _
                    )
                Case GeneralPropertyEnum.FontItalic
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.FontItalic _
                    )
                Case GeneralPropertyEnum.FontUnderline
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.FontUnderline _
                    )
                Case GeneralPropertyEnum.FontStrikeout
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.FontStrikeout _
                    )

                ' Both local cube cases end in LOCAL_CUBE_Create; the Edit case differs only in
                ' the mode flag that LOCAL_CUBE_Edit sets around that call.
                Case GeneralPropertyEnum.LocalCubeCreate
                    LOCAL_CUBE_Create()
                Case GeneralPropertyEnum.LocalCubeEdit
                    LOCAL_CUBE_Edit()

                Case GeneralPropertyEnum.CellProperties
                    Dim ReportTotalText As String = ""
                    ' The flag is cleared before the dialog, so only a True set while the dialog
                    ' runs triggers the data source update. It is cleared again afterwards, so the
                    ' next call also starts from False.
                    CELL_PROPERTIES_FLAG = False
                    CELL_PRPERTIES_Select_dialog(
                        FormImageList16, FormImageListOLAP16 _
                    )
                    If CELL_PROPERTIES_FLAG = True Then
                        OnQueryDesignerDataSource( _
                            RowDataSource _
                            , QueryDesignerDataSource.PropertyEnum.CellProperties _
                        )
                        CELL_PROPERTIES_FLAG = False
                    End If

                ' Execute and Refresh run the designer's query straight away. They skip the busy
                ' check, the empty-command checks and the table mode step that RunQuery makes.
                Case GeneralPropertyEnum.ResultsDataExecuteQuery,
                     GeneralPropertyEnum.ResultsDataRefresh

                    With CType(CubePlayerResultsTableSource, CubePlayerTableSource)
                        .ExecuteQuery(mvarQueryDesigner)
                    End With

                ' RunQuery needs a designer and a results table that does not report itself busy.
                ' With no MDX command it either explains why nothing can run or clears old
                ' results; otherwise it sets the table mode and executes.
                Case GeneralPropertyEnum.RunQuery

                    If Not mvarQueryDesigner Is Nothing Then
                        If CType(CubePlayerResultsTableSource, CubePlayerTableSource).IsQuery2000Busy = False Then

                            ' With an empty MdxCommand, the row, column and data object counts
                            ' choose the outcome. Example: 2 row, 0 column and 0 data objects show
                            ' the first message. 2 rows, 0 columns and 1 data object with
                            ' IsMeasureInColumn = 0 show the second. 0 rows, 0 columns and 1 data
                            ' object with IsMeasureInColumn = 0 show the same text as the second.
                            ' Any other mix clears the table result and the grid.
                            If String.IsNullOrEmpty(QueryDesigner.MdxCommand) = True Then
                                ' MEASURES -> ROWS = no execute
                                If QueryDesigner.RowParserObjects.Count > 0 _
                                    And QueryDesigner.ColumnParserObjects.Count = 0 _
                                    And QueryDesigner.DataParserObjects.Count = 0 _
                                Then
                                    System.Windows.Forms.MessageBox.Show( _
                                        My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_1 & ControlChars.NewLine & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_1A & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_2A & ControlChars.NewLine & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_2A_1 & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_2A_2 _
                                        , "CubePlayer" _
                                        , MessageBoxButtons.OK _
                                        , MessageBoxIcon.Asterisk _
                                   )

                                    '(no existing table / no execute)
                                ElseIf QueryDesigner.RowParserObjects.Count > 0 _
                                    And QueryDesigner.ColumnParserObjects.Count = 0 _
                                    And Not QueryDesigner.DataParserObjects.Count = 0 _
                                    And QueryDesigner.IsMeasureInColumn = 0 _
                                Then

                                    System.Windows.Forms.MessageBox.Show( _
                                         My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_1 & ControlChars.NewLine & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_1A & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_2B & ControlChars.NewLine & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_2B_1 & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_2B_2 _
                                         , "CubePlayer" _
                                         , MessageBoxButtons.OK _
                                         , MessageBoxIcon.Asterisk _
                                   )

                                ElseIf QueryDesigner.RowParserObjects.Count = 0 _
                                    And QueryDesigner.ColumnParserObjects.Count = 0 _
                                    And Not QueryDesigner.DataParserObjects.Count = 0 _
                                    And QueryDesigner.IsMeasureInColumn = 0 _
                                Then

                                    System.Windows.Forms.MessageBox.Show( _
                                        My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_1 & ControlChars.NewLine & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_1A & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_2B & ControlChars.NewLine & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_2B_1 & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0020_NO_EXECUTE_2B_2 _
                                        , "CubePlayer" _
                                       , MessageBoxButtons.OK _
                                       , MessageBoxIcon.Asterisk _
                                  )

                                Else

                                    ' With no command and no layout that needs a message, the
                                    ' result and grid from an earlier run are emptied so they no
                                    ' longer show old data.
                                    ClearQueryTableResultIfAny()
                                    ClearGridIfAny()

                                End If

                            Else

                                ' A layout with only row objects removes the graph split, when a
                                ' graph panel is present, before the query runs.
                                If QueryDesigner.RowParserObjects.Count > 0 _
                                    And QueryDesigner.ColumnParserObjects.Count = 0 _
                                    And QueryDesigner.DataParserObjects.Count = 0 _
                                    Then
                                    If IsGraphPanelPresent() = True Then
                                        RemoveSplit()
                                    End If
                                End If

                                ' Both branches set the table mode from PivotHrows, PivotHcolumns
                                ' and the pivot and mixed-table flags before calling ExecuteQuery,
                                ' so the mode is always in place for the run.
                                If CType(QueryDesigner, QueryBase).HasParameters = True Then
                                    ' Modify with parameters query and execute
                                    CType(CubePlayerResultsTableSource, CubePlayerTableSource).SetTableModFromDesigner(PivotHrows, PivotHcolumns, Me.IsPivotTable, Me.IsMixedTable)

                                    CType(CubePlayerResultsTableSource, CubePlayerTableSource).ExecuteQuery(mvarQueryDesigner)
                                Else
                                    'or simply execute
                                    CType(CubePlayerResultsTableSource, CubePlayerTableSource).SetTableModFromDesigner(PivotHrows, PivotHcolumns, Me.IsPivotTable, Me.IsMixedTable)

                                    CType(CubePlayerResultsTableSource, CubePlayerTableSource).ExecuteQuery(mvarQueryDesigner)
                                End If

                            End If
                        End If
                    End If

                ' A changed setting or measure position (the Settings menu, the lists' Non Empty and
                ' measure position buttons, the Cell Properties toggle) rebuilds the layout's query
                ' with it, run where the designer runs automatically.
                Case GeneralPropertyEnum.DiscardEmptyRows, GeneralPropertyEnum.DiscardEmptyColumns, GeneralPropertyEnum.NonEmptyCrossJoin,
                     GeneralPropertyEnum.AllowDistinctMembers, GeneralPropertyEnum.MeasureLocationRow, GeneralPropertyEnum.MeasureLocationColumn,
                     GeneralPropertyEnum.UseCellProperties_True, GeneralPropertyEnum.UseCellProperties_False
                    OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.SetNonEmpty)

                ' The sort values are matched here but take no action in this method.
                Case GeneralPropertyEnum.SortAscending,
                     GeneralPropertyEnum.SortDescending

                ' The 2000 style values are forwarded like the font toggles, each to its
                ' PropertyEnum member of the same name on RowDataSource.
                Case GeneralPropertyEnum.Underline2000
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.Underline2000 _
                    )

                Case GeneralPropertyEnum.Bold2000
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.Bold2000 _
                    )

                Case GeneralPropertyEnum.Italic2000
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.Italic2000 _
                    )

                Case GeneralPropertyEnum.Undoline2000
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.Undoline2000 _
                    )

                Case GeneralPropertyEnum.NotBold2000
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.NotBold2000 _
                    )

                Case GeneralPropertyEnum.NotItalic2000
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.NotItalic2000 _
                    )

                ' Fore and back colour values for fonts, cells and custom members are forwarded
                ' the same way, one data source property per case.
                Case GeneralPropertyEnum.FontFore1
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.FontFore1 _
                    )

                Case GeneralPropertyEnum.FontFore2
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.FontFore2 _
                    )

                Case GeneralPropertyEnum.FontBack1
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.FontBack1 _
                    )

                Case GeneralPropertyEnum.FontBack2
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.FontBack2 _
                    )

                Case GeneralPropertyEnum.CellFore1
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.CellFore1 _
                    )

                Case GeneralPropertyEnum.CellFore2
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.CellFore2 _
                    )

                Case GeneralPropertyEnum.CellBack1
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.CellBack1 _
                    )

                Case GeneralPropertyEnum.CellBack2
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.CellBack2 _
                    )

                Case GeneralPropertyEnum.CustomMemberFore1
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.CustomMemberFore1 _
                    )

                Case GeneralPropertyEnum.CustomMemberFore2
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.CustomMemberFore2 _
                    )

                Case GeneralPropertyEnum.CustomMemberBack1
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.CustomMemberBack1 _
                    )

                Case GeneralPropertyEnum.CustomMemberBack2
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.CustomMemberBack2 _
                    )

                ' Highlight, Writable and RemoveMemberProperies follow the same one to one
                ' forwarding to RowDataSource.
                Case GeneralPropertyEnum.Highlight
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.Highlight _
                    )

                Case GeneralPropertyEnum.Writable
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.Writable _
                    )

                Case GeneralPropertyEnum.RemoveMemberProperies
                    OnQueryDesignerDataSource( _
                        RowDataSource _
                        , QueryDesignerDataSource.PropertyEnum.RemoveMemberProperies _
                    )

            End Select

        End Sub

        ''' <summary>
        ''' Calls CleanupALL on the last query result when one exists. Any exception is swallowed,
        ''' so a failed cleanup does not stop the RunQuery path that calls this method.
        ''' </summary>
        Private Sub ClearQueryTableResultIfAny()
            Try
                If Not QueryTableResult Is Nothing Then
                    QueryTableResult.CleanupALL()
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Empties the grid of the table source by setting its column and row counts to zero;
        ''' exceptions are swallowed, as in ClearQueryTableResultIfAny.
        ''' </summary>
        Private Sub ClearGridIfAny()
            Try
                ' AndAlso stops before the cast and the GridQueryControl read when
                ' QueryTableSource is Nothing.
                If Not QueryTableSource Is Nothing _
                    AndAlso Not CType(QueryTableSource, CubePlayerTableSource).GridQueryControl Is Nothing Then

                    With CType(QueryTableSource, CubePlayerTableSource).GridQueryControl
                        ' BeginUpdate and EndUpdate put both count changes into a single update of
                        ' the grid.
                        .BeginUpdate()
                        .Cols.Count = 0
                        .Rows.Count = 0
                        .EndUpdate()
                    End With

                End If
            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region " Query Designer "

#Region "LOCAL_CUBE"
        ''' <summary>
        ''' Creates a local cube file from the designer's current query, or in edit mode prepares
        ''' the statement and hands it on. The cube checks, a first preparation, the measure and
        ''' dimension checks and the dialog all run before any connection exists. A refusal at any
        ''' of those steps therefore exits with no server work done.
        ''' </summary>
        Private Sub LOCAL_CUBE_Create()
            Dim CONN_STRING As String
            Dim ACTIVE_SSAS_DB_CONN As AdomdConnection = Nothing
            Dim CREATE_CUBE_MDX As String
            Dim ACTIVE_SSAS_DB_CMD As AdomdCommand = Nothing

            Dim QueryPlan As String
            Dim Dialog_OK As Boolean
            Dim Local_File As String
            Dim Local_File_Name As String
            Dim Local_File_Location As String
            Dim Local_Cube_Name As String
            Dim Local_Cube_Description As String
            Dim Do_We_Over_Write As Boolean
            Dim LOCAL_CUBE_PrepareMDX_Text As String

            Dim ReportTotalText As String


            Try

                ' Perspectives and SSAS 8.0 cubes are rejected first, before any MDX is prepared.
                If SelectedCube.IsPerspective = True Then
                    System.Windows.Forms.MessageBox.Show( _
                        "You can not create local cube from perspective!" _
                         & ControlChars.NewLine & ControlChars.NewLine & "Local cube can be created only from regular cube               " _
                        , "CubePlayer" _
                        , MessageBoxButtons.OK _
                        , MessageBoxIcon.Asterisk _
                    )
                    Exit Sub ' Exit For Perspective: Local Cube can not be created from Perspective cube

                ElseIf QueryDesigner.Cube.ServerType = OlapServerType.SSAS_8_0 Then
                    System.Windows.Forms.MessageBox.Show( _
                            "This feature is not available for SSAS 8.0" _
                           , "CubePlayer" _
                           , MessageBoxButtons.OK _
                           , MessageBoxIcon.Asterisk _
                    )
                    Exit Sub ' Exit for SSAS8 bcaouse SSAS8 can not execute CMD with statement: CREATE GLOBAL CUBE

                End If

                ' ok, continue.

                LOCAL_CUBE_MDX_HAS_ERRORS = False
                ' The error flag is reset just above, so only this preparation can set it. The
                ' text returned here is used only for the error check and the DIMENSION check
                ' below; the statement that runs is built again later from the dialog's file and
                ' cube name.
                LOCAL_CUBE_PrepareMDX_Text = LOCAL_CUBE_PrepareMDX_With_Name("HuHu", "Juju")

                If LOCAL_CUBE_MDX_HAS_ERRORS = True Then
                    ' "P" marks a stop the user already chose during preparation, so no further
                    ' message is shown. Any other error gets the aborted message.
                    If LOCAL_CUBE_MDX_HAS_ERRORS_String = "P" Then
                        ' In the method LOCAL_CUBE_PrepareMDX_With_Name, User have pressed  "Cancel" or "No" or "Yes" at SubMerge question
                        Exit Sub
                    Else
                        System.Windows.Forms.MessageBox.Show( _
                             My.Resources.CubePlayerLocalization.Z0033_LOCAL_CUBE_3 _
                             & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0033_LOCAL_CUBE_4a _
                             & ControlChars.NewLine & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0033_LOCAL_CUBE_ABORTED _
                             , "CubePlayer" _
                             , MessageBoxButtons.OK _
                             , MessageBoxIcon.Error _
                        )
                        Exit Sub
                    End If
                End If

                ' The dialog outputs start empty before the dialog fills them.
                Local_File_Name = ""
                Local_File = ""
                Local_File_Location = ""
                Local_Cube_Name = ""
                Local_Cube_Description = ""

                ' A local cube needs at least one measure. When data objects exist but
                ' LOCAL_CUBE_Do_we_have_Measures still returns False, the message adds a
                ' not-calculated line.
                If LOCAL_CUBE_Do_we_have_Measures = False Then

                    If QueryDesigner.DataParserObjects.Count > 0 Then
                        System.Windows.Forms.MessageBox.Show( _
                             My.Resources.CubePlayerLocalization.Z0030_NOT_CALCULATED _
                             & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0030_AT_LEAST_MEASURE _
                             , "CubePlayer" _
                             , MessageBoxButtons.OK _
                             , MessageBoxIcon.Error _
                        )
                    Else
                        System.Windows.Forms.MessageBox.Show( _
                             My.Resources.CubePlayerLocalization.Z0030_AT_LEAST_MEASURE _
                              , "CubePlayer" _
                              , MessageBoxButtons.OK _
                              , MessageBoxIcon.Error _
                        )
                    End If
                    Exit Sub

                ElseIf LOCAL_CUBE_PrepareMDX_Text.Contains("DIMENSION") = False Then
                    ' The DIMENSION test is a case-sensitive String.Contains on the prepared text,
                    ' so only the upper-case word passes.
                    System.Windows.Forms.MessageBox.Show( _
                        My.Resources.CubePlayerLocalization.Z0030_AT_LEAST_DIMENSION _
                        , "CubePlayer" _
                        , MessageBoxButtons.OK _
                        , MessageBoxIcon.Error _
                    )
                    Exit Sub

                End If

                ' False is the create path, which asks for a file and a cube name. True is the
                ' edit path in the Else branch, which never opens a connection.
                If LOCAL_CUBE_DO_EDIT = False Then
                    With New DialogCreateLocalCube()

                        ' The dialog opens on the path, file name and cube name kept from the
                        ' previous run.
                        .ItemName = LOCAL_CUBE_FILE_NAME
                        .ItemLocation = LOCAL_CUBE_PATH

                        .CubeName = Me.LOCAL_CUBE_NAME

                        .AllowReplacing = True
                        .ItemExtension = ".cub"
                        ' SetEdit receives LOCAL_CUBE_DO_EDIT, which is always False inside this
                        ' branch.
                        .SetEdit = LOCAL_CUBE_DO_EDIT

                        .ShowDialog()

                        ' Only a confirmed dialog fills the locals used for the statement, the
                        ' file check and the success message.
                        If .DialogOk = True Then
                            Dialog_OK = True

                            Local_File_Name = .ItemName
                            Local_File = .ItemFile
                            Local_Cube_Name = .CubeName
                            Local_Cube_Description = .ItemDescription

                            Do_We_Over_Write = .AllowReplacing
                        End If

                        ' These fields are written back even after a cancel, so the next dialog
                        ' reopens with whatever the user last entered.
                        Me.LOCAL_CUBE_NAME = .CubeName
                        LOCAL_CUBE_FILE_NAME = .ItemName
                        LOCAL_CUBE_PATH = .ItemLocation

                        ' IsItEditLocalCube takes the dialog's Edit value.
                        IsItEditLocalCube = .Edit

                        .Close()
                        .Dispose()

                    End With

                    ' A cancelled dialog ends here, before the connection and the command are
                    ' created.
                    If Dialog_OK = False Then
                        Exit Sub
                    End If

                Else
                    ' Empty or Nothing path, file and cube name fields get fixed defaults, so the
                    ' joined path below is never built from empty parts.
                    If String.IsNullOrEmpty(LOCAL_CUBE_PATH) = True Then
                        LOCAL_CUBE_PATH = "File_Path"
                    End If
                    If String.IsNullOrEmpty(LOCAL_CUBE_FILE_NAME) = True Then
                        LOCAL_CUBE_FILE_NAME = "File_Name"
                    End If
                    If String.IsNullOrEmpty(Me.LOCAL_CUBE_NAME) = True Then
                        Me.LOCAL_CUBE_NAME = "Cube_Name"
                    End If
                    ' A separator is added only when the path lacks one: D:\Data\ with Sales gives
                    ' D:\Data\Sales.cub, and D:\Data with Sales gives the same file.
                    If (LOCAL_CUBE_PATH.EndsWith("\")) Then
                        LOCAL_CUBE_MDX = LOCAL_CUBE_PrepareMDX_With_Name(LOCAL_CUBE_PATH & LOCAL_CUBE_FILE_NAME & ".cub", Me.LOCAL_CUBE_NAME)
                    Else
                        LOCAL_CUBE_MDX = LOCAL_CUBE_PrepareMDX_With_Name(LOCAL_CUBE_PATH & "\" & LOCAL_CUBE_FILE_NAME & ".cub", Me.LOCAL_CUBE_NAME)
                    End If
                    ' No case in the Select of OnGeneralPropertyChanged handles EditLocalCube, so
                    ' the statement reaches an override of that method when one exists. This call
                    ' and the stored LOCAL_CUBE_MDX are the whole result of edit mode.
                    OnGeneralPropertyChanged(GeneralPropertyEnum.EditLocalCube, LOCAL_CUBE_MDX)
                    Exit Sub
                End If

                ' The connection uses the connection string of the database that holds the
                ' designer's cube, so the statement runs on that server.
                CONN_STRING = QueryDesigner.Cube.Database.ConnectionString

                ACTIVE_SSAS_DB_CONN = New AdomdConnection(CONN_STRING)

                ' This second preparation uses the full file path from the dialog's ItemFile and
                ' the chosen cube name; this is the text the command executes.
                CREATE_CUBE_MDX = LOCAL_CUBE_PrepareMDX_With_Name(Local_File, Local_Cube_Name)
                ACTIVE_SSAS_DB_CMD = New AdomdCommand(CREATE_CUBE_MDX, ACTIVE_SSAS_DB_CONN)

                ReportTotalText = ""

                ' An existing file is deleted only after the user answers Yes. A No exits, and
                ' Finally disposes the command and the connection, which has not been opened.
                If System.IO.File.Exists(Local_File) = True Then
                    ReportTotalText = My.Resources.CubePlayerLocalization.Z0029_ITEM_EXIST & ControlChars.NewLine
                    ReportTotalText = ReportTotalText & ControlChars.NewLine
                    ReportTotalText = ReportTotalText & "               """ & Local_File & """" & ControlChars.NewLine
                    ReportTotalText = ReportTotalText & ControlChars.NewLine
                    ReportTotalText = ReportTotalText & My.Resources.CubePlayerLocalization.Z0029_ITEM_EXIST_1 & ControlChars.NewLine
                    ReportTotalText = ReportTotalText & ControlChars.NewLine

                    If System.Windows.Forms.MessageBox.Show( _
                        ReportTotalText _
                    , "CubePlayer" _
                    , MessageBoxButtons.YesNo _
                    , MessageBoxIcon.Question) = DialogResult.Yes Then
                        IO.File.Delete(Local_File)
                    Else
                        Exit Sub
                    End If
                End If

                ' The connection opens only after the file question, so a No answer never opens
                ' it.
                ACTIVE_SSAS_DB_CONN.Open()

                ' The wait cursor covers only ExecuteNonQuery. When the command fails, the Catch
                ' restores the default cursor.
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

                QueryPlan = ""
                If Not String.IsNullOrEmpty(QueryDesigner.MdxCommand) = True Then
                    QueryPlan = QueryDesigner.MdxCommand
                End If

                ACTIVE_SSAS_DB_CMD.ExecuteNonQuery()

                Me.Cursor = System.Windows.Forms.Cursors.Default

                ' Setting the connection to Nothing after disposal keeps Finally from closing it a
                ' second time; the command is still disposed there.
                ACTIVE_SSAS_DB_CONN.Close()
                ACTIVE_SSAS_DB_CONN.Dispose()
                ACTIVE_SSAS_DB_CONN = Nothing

                ' The success message names the cube chosen in the dialog.
                ReportTotalText = ""
                ReportTotalText = My.Resources.CubePlayerLocalization.Z0028_LOCAL_CUBE & ControlChars.NewLine
                ReportTotalText = ReportTotalText & ControlChars.NewLine
                ReportTotalText = ReportTotalText & "               """ & Local_Cube_Name & """          " & ControlChars.NewLine
                ReportTotalText = ReportTotalText & ControlChars.NewLine
                ReportTotalText = ReportTotalText & My.Resources.CubePlayerLocalization.Z0028_LOCAL_CUBE_1 & ControlChars.NewLine
                ReportTotalText = ReportTotalText & ControlChars.NewLine
                System.Windows.Forms.MessageBox.Show( _
                    ReportTotalText _
                    , "CubePlayer" _
                    , MessageBoxButtons.OK _
                    , MessageBoxIcon.Information _
                )

            Catch ex As Exception
                ' Any failure, including a failed delete, open or execute, is reported by its
                ' message, and the cursor is restored.
                System.Windows.Forms.MessageBox.Show(ex.Message)
                Me.Cursor = System.Windows.Forms.Cursors.Default
            Finally
                ' Finally runs on every exit from the Try, each early Exit Sub included, so the
                ' command and the connection are disposed whenever they were created.
                If Not ACTIVE_SSAS_DB_CMD Is Nothing Then
                    ACTIVE_SSAS_DB_CMD.Dispose()
                End If
                If Not ACTIVE_SSAS_DB_CONN Is Nothing Then
                    ACTIVE_SSAS_DB_CONN.Close()
                    ACTIVE_SSAS_DB_CONN.Dispose()
                End If
            End Try

            ' Reached when the Try ends without an Exit Sub, after a normal finish or a caught
            ' error, and leaves the default cursor in place.
            Me.Cursor = System.Windows.Forms.Cursors.Default

        End Sub

        ''' <summary>
        ''' Runs LOCAL_CUBE_Create in edit mode, where it skips the dialog and the connection and
        ''' passes the prepared statement through OnGeneralPropertyChanged. The flag is reset
        ''' afterwards, so later Create calls take the dialog path. LOCAL_CUBE_Create's own Try
        ''' catches exceptions from its body, so it returns normally and the reset line runs.
        ''' </summary>
        Private Sub LOCAL_CUBE_Edit()

            Try
                LOCAL_CUBE_DO_EDIT = True
                LOCAL_CUBE_Create()
                LOCAL_CUBE_DO_EDIT = False

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message)
                Me.Cursor = System.Windows.Forms.Cursors.Default
            End Try

            Me.Cursor = System.Windows.Forms.Cursors.Default

        End Sub

#End Region

#End Region

#End Region

    End Class

End Namespace
