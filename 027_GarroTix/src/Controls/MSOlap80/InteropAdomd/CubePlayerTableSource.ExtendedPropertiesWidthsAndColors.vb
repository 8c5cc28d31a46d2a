' Saves and restores the table grid's column widths, colors the data rows of one specific row
' member, and loads preset minigraph configurations onto query measures. When DisplayMode is 3,
' widths live in QueryTableResult's ColumnHierarchyWidthCollection and ColumnWidthCollection,
' which are also pushed into IQueryTableStyle. Otherwise they are kept as separate "colum_width_"
' entries in IQueryTableStyle. SetTableExtendedTableProperties_SetColumnWidth writes these stores,
' and SetTableExtendedTableProperties_SetFixColumnWidth reads them back after the grid is rebuilt.
' Both build their keys from the unique names held as user data in the fixed header cells, so they
' depend on the same header layout. The minigraph methods rebuild MGPredefined from MGd's format
' entries, then attach each loaded configuration to every measure whose name the entry key
' contains.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.C1Preview

Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Imports GarroTix.Common.AlphaImageList

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports System.Resources
Imports System.Runtime.InteropServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.MiniGraph
Imports GarroTix.Strings
Imports C1.Win.C1FlexGrid.Util


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "GRID RENDERING"

#Region "Set Grid Appearance"

    ''' <summary>
    ''' Reapplies saved widths to the fixed (row header) columns, then lets QueryTableResult size
    ''' the columns and header rows. Pass False when batching several grid changes so that painting
    ''' is resumed only once by the caller.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_SetFixColumnWidth(Optional ByVal DoIhaveToRedrawGrid As Boolean = True)
        Try
            ' With no result there are no header cells to match, so nothing is restored and Redraw
            ' is left untouched.
            If QueryTableResult Is Nothing Then Exit Sub
            ' Painting is suspended so that the many width changes below do not each repaint the
            ' grid.
            GridQueryControl.Redraw = False
            'CAPTURE FIXED COLUMN WIDTHS
            Dim myHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            Dim HierarchyUN As String = ""
            Dim myColumnWidth As Integer = 0
            Dim myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
            Dim myProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
            ' In this mode a header column holds a hierarchy cell with a level or property cell
            ' directly beneath it, and the saved key joins the two unique names.
            If DisplayMode = 3 Then
                If QueryTableResult.ColumnHierarchyWidthCollection.Count > 0 Then
                    For mycc = 0 To FixedColumnCount - 1
                        ' Every fixed row of each fixed column is scanned, so if several rows
                        ' match, the last one's width is applied.
                        For mycr = 0 To QueryTableResult.FixedRowCount - 1
                            If GridQueryControl.Rows.Fixed > 0 Then
                                If TypeOf (GridQueryControl.GetUserData(mycr, mycc)) Is Heirarchy Then
                                    myHierarchy = CType(GridQueryControl.GetUserData(mycr, mycc), Heirarchy)
                                    HierarchyUN = myHierarchy.UniqueName
                                    ' The row below is read even when mycr is the last fixed row,
                                    ' so that read lands in the first data row and only counts if
                                    ' it holds a level.
                                    If TypeOf (GridQueryControl.GetUserData(mycr + 1, mycc)) Is QueryTableParserLevel Then
                                        myLevel = CType(GridQueryControl.GetUserData(mycr + 1, mycc), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserLevel).Level
                                        ' For example, hierarchy "[H]" over level "[H].[L]" gives
                                        ' the key "[H]||[H].[L]", which is the same form the save
                                        ' method builds.
                                        HierarchyUN = HierarchyUN & "||" & myLevel.UniqueName
                                    ElseIf TypeOf (GridQueryControl.GetUserData(mycr + 1, mycc)) Is Microsoft.AnalysisServices.AdomdClient.MemberProperty Then
                                        myProperty = CType(GridQueryControl.GetUserData(mycr + 1, mycc), Microsoft.AnalysisServices.AdomdClient.MemberProperty)
                                        HierarchyUN = HierarchyUN & "||" & myProperty.UniqueName
                                    Else
                                        ' A hierarchy cell with neither a level nor a property
                                        ' beneath it has no key that could have been restored, so
                                        ' the row is skipped.
                                        Continue For
                                    End If
                                    ' Keys without the "||" separator are never looked up, even
                                    ' though the save method can store a bare hierarchy name.
                                    If String.IsNullOrEmpty(HierarchyUN) Or Not HierarchyUN.Contains("||") Then Continue For
                                    If QueryTableResult.ColumnHierarchyWidthCollection.ContainsKey(HierarchyUN) Then
                                        ' The stored value is mapped as when saving: -1 hides the
                                        ' column (width 0) and 0 gives the default width (-1).
                                        myColumnWidth = QueryTableResult.ColumnHierarchyWidthCollection.Item(HierarchyUN)
                                        If myColumnWidth = -1 Then
                                            GridQueryControl.Cols(mycc).Width = 0
                                        ElseIf myColumnWidth = 0 Then
                                            GridQueryControl.Cols(mycc).Width = -1
                                        ElseIf myColumnWidth > 0 Then
                                            GridQueryControl.Cols(mycc).Width = myColumnWidth
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            Else
                ' Outside DisplayMode 3, only the last fixed row is examined, and the key is
                ' "colum_width_" followed by the hierarchy's or property's unique name.
                For mycc = 0 To FixedColumnCount - 1
                    If GridQueryControl.Rows.Fixed > 0 Then
                        If TypeOf (GridQueryControl.GetUserData(GridQueryControl.Rows.Fixed - 1, mycc)) Is Heirarchy Then
                            myHierarchy = CType(GridQueryControl.GetUserData(GridQueryControl.Rows.Fixed - 1, mycc), Heirarchy)
                            ' Unlike the DisplayMode 3 branch, a value of 0 here leaves the
                            ' column's current width unchanged rather than resetting it to the
                            ' default.
                            myColumnWidth = IQueryTableStyle.GetValue(Of Integer)("colum_width_" & myHierarchy.UniqueName)
                            If myColumnWidth = -1 Then
                                GridQueryControl.Cols(mycc).Width = 0
                            ElseIf myColumnWidth > 0 Then
                                GridQueryControl.Cols(mycc).Width = myColumnWidth
                            End If
                        ElseIf TypeOf (GridQueryControl.GetUserData(GridQueryControl.Rows.Fixed - 1, mycc)) Is Microsoft.AnalysisServices.AdomdClient.MemberProperty Then
                            myProperty = CType(GridQueryControl.GetUserData(GridQueryControl.Rows.Fixed - 1, mycc), Microsoft.AnalysisServices.AdomdClient.MemberProperty)
                            myColumnWidth = IQueryTableStyle.GetValue(Of Integer)("colum_width_" & myProperty.UniqueName)
                            If myColumnWidth = -1 Then
                                GridQueryControl.Cols(mycc).Width = 0
                            ElseIf myColumnWidth > 0 Then
                                GridQueryControl.Cols(mycc).Width = myColumnWidth
                            End If

                        End If
                    End If
                Next
            End If
            'SET COLUMN WIDTH IF MG DISPLAY IS NOT ACTIVE
            If Not MiniGraph.Active Then QueryTableResult.SetColumnsWidth(GridQueryControl, True)
            'SET ROW HEIGHTS NICE AND EASY
            QueryTableResult.SetHeaderRowHeight(GridQueryControl, True)
            ' When the caller passes False, Redraw stays False after this method returns.
            If DoIhaveToRedrawGrid Then GridQueryControl.Redraw = True
        Catch ex As Exception
            ' The exception's own message is not shown, and the same text appears in every handler
            ' in this file.
            MessageBox.Show("SetExtendedTableProperties_Width - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Stores one column's width and applies it to the grid. Type "FIX" targets a header column
    ''' keyed by unique name, and "NUMBER" targets a data column keyed by position; any other Type
    ''' changes nothing. For FIX, ColumnWidth -1 hides the column, 0 restores the default and a
    ''' positive value is used as is.
    ''' </summary>
    Private Sub SetTableExtendedTableProperties_SetColumnWidth(ByVal Type As String, ByVal HierarchyUN As String,
    ByVal ColumnIndex As Integer, Optional ByVal ColumnWidth As Integer = 0, Optional ByVal DoIhaveToRedrawGrid As Boolean = True)
        Try
            'APPLY CHANGE TO COLUMN OF THE GRID
            GridQueryControl.Redraw = False
            If DisplayMode = 3 Then
                If Type = "FIX" Then
                    Dim myHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                    Dim myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                    Dim myProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
                    ' This loop stops at the first fixed row holding a hierarchy, matching how the
                    ' restore path pairs a hierarchy with the cell beneath it.
                    For mycr = 0 To QueryTableResult.FixedRowCount - 1
                        If GridQueryControl.GetUserData(mycr, ColumnIndex) IsNot Nothing AndAlso GridQueryControl.GetUserData(mycr, ColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                            myHierarchy = CType(GridQueryControl.GetUserData(mycr, ColumnIndex), Heirarchy)
                            HierarchyUN = myHierarchy.UniqueName
                            ' If the cell below holds neither a level nor a property, the key
                            ' stays the bare hierarchy name.
                            If GridQueryControl.GetUserData(mycr + 1, ColumnIndex) IsNot Nothing AndAlso GridQueryControl.GetUserData(mycr + 1, ColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserLevel) Then
                                myLevel = CType(GridQueryControl.GetUserData(mycr + 1, ColumnIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserLevel).Level
                                HierarchyUN = HierarchyUN & "||" & myLevel.UniqueName
                            ElseIf GridQueryControl.GetUserData(mycr + 1, ColumnIndex) IsNot Nothing AndAlso GridQueryControl.GetUserData(mycr + 1, ColumnIndex).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
                                myProperty = CType(GridQueryControl.GetUserData(mycr + 1, ColumnIndex), Microsoft.AnalysisServices.AdomdClient.MemberProperty)
                                HierarchyUN = HierarchyUN & "||" & myProperty.UniqueName
                            End If
                            Exit For
                        End If
                    Next
                    ' If no header cell matched, the HierarchyUN argument passed in is used as the
                    ' key, and an empty one ends the method.
                    If String.IsNullOrEmpty(HierarchyUN) Then Exit Sub
                    'Save rowcol width zresolve issues with resize
                    If QueryTableResult.ColumnHierarchyWidthCollection.ContainsKey(HierarchyUN) Then
                        QueryTableResult.ColumnHierarchyWidthCollection.Remove(HierarchyUN)
                    End If
                    QueryTableResult.ColumnHierarchyWidthCollection.Add(HierarchyUN, ColumnWidth)
                    ' The whole collection is written into the table style so that the widths
                    ' persist along with the other style settings.
                    IQueryTableStyle.SetValue("ColumnHierarchyWidthCollection", QueryTableResult.ColumnHierarchyWidthCollection)
                    ' These are the same mappings the restore path applies: -1 becomes width 0
                    ' (hidden) and 0 becomes -1 (the grid's default width).
                    If ColumnWidth = -1 Then
                        GridQueryControl.Cols(ColumnIndex).Width = 0
                    ElseIf ColumnWidth = 0 Then
                        GridQueryControl.Cols(ColumnIndex).Width = -1
                    ElseIf ColumnWidth > 0 Then
                        GridQueryControl.Cols(ColumnIndex).Width = ColumnWidth
                    End If
                ElseIf Type = "NUMBER" Then
                    If QueryTableResult.ColumnWidthCollection.Count > 0 Then
                        ' The key is the position among data columns, so with 2 fixed columns,
                        ' grid column 5 is stored under key 3.
                        If QueryTableResult.ColumnWidthCollection.ContainsKey(ColumnIndex - QueryTableResult.FixedColumnCount) Then
                            QueryTableResult.ColumnWidthCollection.Remove(ColumnIndex - QueryTableResult.FixedColumnCount)
                        End If
                    End If
                    QueryTableResult.ColumnWidthCollection.Add(ColumnIndex - QueryTableResult.FixedColumnCount, ColumnWidth)
                    IQueryTableStyle.SetValue("ColumnWidthCollection", QueryTableResult.ColumnWidthCollection)
                    ' Number column widths are applied exactly as given, with no translation of -1
                    ' or 0.
                    GridQueryControl.Cols(ColumnIndex).Width = ColumnWidth
                End If
            Else
                If Type = "FIX" Then
                    Dim myHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                    ' This loop does not stop early, so the last fixed row holding a hierarchy or
                    ' property supplies the name, which is the row the restore path reads.
                    For mycr = 0 To QueryTableResult.FixedRowCount - 1
                        If GridQueryControl.GetUserData(mycr, ColumnIndex) IsNot Nothing AndAlso GridQueryControl.GetUserData(mycr, ColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                            myHierarchy = CType(GridQueryControl.GetUserData(mycr, ColumnIndex), Heirarchy)
                            HierarchyUN = myHierarchy.UniqueName
                        ElseIf GridQueryControl.GetUserData(mycr, ColumnIndex) IsNot Nothing AndAlso GridQueryControl.GetUserData(mycr, ColumnIndex).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
                            Dim myProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
                            myProperty = CType(GridQueryControl.GetUserData(mycr, ColumnIndex), Microsoft.AnalysisServices.AdomdClient.MemberProperty)
                            HierarchyUN = myProperty.UniqueName
                        End If
                    Next
                    If String.IsNullOrEmpty(HierarchyUN) Then Exit Sub
                    ' The prefixed key is the one
                    ' SetTableExtendedTableProperties_SetFixColumnWidth reads back outside
                    ' DisplayMode 3.
                    IQueryTableStyle.SetValue("colum_width_" & HierarchyUN, ColumnWidth)
                    If ColumnWidth = -1 Then
                        GridQueryControl.Cols(ColumnIndex).Width = 0
                    ElseIf ColumnWidth = 0 Then
                        GridQueryControl.Cols(ColumnIndex).Width = -1
                    ElseIf ColumnWidth > 0 Then
                        GridQueryControl.Cols(ColumnIndex).Width = ColumnWidth
                    End If
                ElseIf Type = "NUMBER" Then
                    If QueryTableResult.ColumnWidthCollection.Count > 0 Then
                        ' Same position-based key as in the DisplayMode 3 branch: grid column
                        ' index minus the result's fixed column count.
                        If QueryTableResult.ColumnWidthCollection.ContainsKey(ColumnIndex - QueryTableResult.FixedColumnCount) Then
                            QueryTableResult.ColumnWidthCollection.Remove(ColumnIndex - QueryTableResult.FixedColumnCount)
                        End If
                    End If
                    QueryTableResult.ColumnWidthCollection.Add(ColumnIndex - QueryTableResult.FixedColumnCount, ColumnWidth)
                    IQueryTableStyle.SetValue("ColumnWidthCollection", QueryTableResult.ColumnWidthCollection)
                    GridQueryControl.Cols(ColumnIndex).Width = ColumnWidth

                End If
            End If
            If DoIhaveToRedrawGrid Then GridQueryControl.Redraw = True
        Catch ex As Exception
            MessageBox.Show("SetExtendedTableProperties_Width - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


#End Region

#Region "CUSTOM STYLING"
    ''' <summary>
    ''' Paints every data cell of a row blue when the member in that row's first column has one
    ''' exact unique name; all other rows are left as they are.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_SetRowColors_CPTS()

        Try
            'APPLY CUSTOM DESIGN
            GridQueryControl.Redraw = False
            Dim MyStyle As CellStyle = Nothing
            Dim MyWorkstring As String
            Dim MyCellStyle As CellStyle = Nothing
            ' Only data rows are visited, since the loop starts at the first non-fixed row.
            For mycr = GridQueryControl.Rows.Fixed To GridQueryControl.Rows.Count - 1
                If IsNothing(GridQueryControl.GetUserData(mycr, 0)) = False Then
                    If TypeOf (GridQueryControl.GetUserData(mycr, 0)) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                        ' The comparison is an exact, case-sensitive string match on the member's
                        ' unique name.
                        If CType(GridQueryControl.GetUserData(mycr, 0), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName = "[Customer].[hCountry].[Country].&[Canada]" Then
                            MyWorkstring = ""
                            ' Fixed columns are skipped, so only the value cells change color.
                            For mycc = FixedColumnCount To GridQueryControl.Cols.Count - 1
                                MyCellStyle = GridQueryControl.GetCellStyle(mycr, mycc)
                                ' Each cell gets its own style name, built from the column and
                                ' then the row, so column 12 of row 3 uses
                                ' "New_Row_Member_Style112_3". A second call reuses that style
                                ' instead of adding another one.
                                If Not GridQueryControl.Styles.Item("New_Row_Member_Style1" & mycc.ToString & "_" & mycr.ToString) Is Nothing Then
                                    MyStyle = GridQueryControl.Styles.Item("New_Row_Member_Style1" & mycc.ToString & "_" & mycr.ToString)
                                Else
                                    ' A new style is created from the cell's current style, which
                                    ' keeps its font and format and changes only the back color.
                                    MyStyle = GridQueryControl.Styles.Add("New_Row_Member_Style1" & mycc.ToString & "_" & mycr.ToString, MyCellStyle)
                                End If
                                'Apply the custom cell style
                                MyStyle.BackColor = Color.Blue
                                GridQueryControl.SetCellStyle(mycr, mycc, MyStyle)
                            Next
                        End If
                    End If
                End If
            Next

            GridQueryControl.Redraw = True

        Catch ex As Exception
            MessageBox.Show("SetExtendedTableProperties_Width - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "MINIGRAPH METHODS"

#Region "DISPLAY AND VIEW"
    ''' <summary>
    ''' Runs only when Ak is "MGPreset" and both the dictionary and MGd are set. Presets are read
    ''' from Documents\GarroTix.CubePlayer\MG\&lt;MGType&gt;\&lt;MGfileName&gt;.
    ''' </summary>
    Private Sub MG_Check_If_Defaults_Set_On(Optional ByVal measuredisplaytypes As Dictionary(Of String, IMiniGraphConfiguration) = Nothing)
        ' myMinigraphType and MyMiniGraphKey are not read anywhere in this method.
        If Ak = "MGPreset" Then
            'See if we have defaults added
            Dim myMinigraphType As MiniGraphType = MiniGraphType.Line
            Dim MyMiniGraphKey As String = Nothing
            ' This is the root folder for presets; the MGType and file name from each format entry
            ' are appended beneath it.
            Dim myCHFpath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\GarroTix.CubePlayer\MG"
            If measuredisplaytypes Is Nothing Then Exit Sub
            If MGd Is Nothing Then Exit Sub
            'reinitialize items
            MG_Set_Predefined_Measure_String()
            For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
                For Each MGf As MGEntry In MGd.Formats
                    ' The key match is a substring test, so a measure named "Sales" also picks up
                    ' an entry whose key contains "Sales Amount". When several entries match, the
                    ' one loaded last wins.
                    If MGf.Key.Contains(qm.MeasureName) Then
                        ' A new configuration object is loaded from disk for each match, so
                        ' measures never share one instance.
                        Dim mymg As IMiniGraphConfiguration = GarroTix.Orion.Poly.Load(Of IMiniGraphConfiguration)(myCHFpath & "\" & MGf.MGType & "\" & MGf.MGfileName)
                        'Give the name of the measure now that we got it in 1.2.0.0 and later
                        mymg.SetValue("measure", qm.MeasureName)
                        ' Removing before adding replaces the measure's existing configuration in
                        ' the caller's dictionary.
                        If Not measuredisplaytypes.ContainsKey(qm.MeasureName) Then
                            measuredisplaytypes.Add(qm.MeasureName, mymg)
                        Else
                            measuredisplaytypes.Remove(qm.MeasureName)
                            measuredisplaytypes.Add(qm.MeasureName, mymg)
                        End If
                        ' The configuration is set both on the enumerated measure and on the
                        ' measure of the same name in mvarQueryTableResult.
                        qm.Display = mymg
                        mvarQueryTableResult.QueryMeasures.Item(qm.MeasureName).Display = mymg
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Performs the same preset loading as MG_Check_If_Defaults_Set_On, but only updates the
    ''' measures and fills no dictionary.
    ''' </summary>
    Private Sub MG_Check_If_Defaults_Set_On_1()
        If Ak = "MGPreset" Then
            'See if we have defaults added
            Dim myMinigraphType As MiniGraphType = MiniGraphType.Line
            Dim MyMiniGraphKey As String = Nothing
            Dim myCHFpath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\GarroTix.CubePlayer\MG"

            If MGd Is Nothing Then Exit Sub
            'reinitialize items
            MG_Set_Predefined_Measure_String()
            For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
                For Each MGf As MGEntry In MGd.Formats
                    If MGf.Key.Contains(qm.MeasureName) Then
                        Dim mymg As IMiniGraphConfiguration = GarroTix.Orion.Poly.Load(Of IMiniGraphConfiguration)(myCHFpath & "\" & MGf.MGType & "\" & MGf.MGfileName)
                        'Give the name of the measure now that we got it in 1.2.0.0 and later
                        mymg.SetValue("measure", qm.MeasureName)


                        qm.Display = mymg
                        mvarQueryTableResult.QueryMeasures.Item(qm.MeasureName).Display = mymg
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Requires MGd to be set. Each entry becomes "unique name | file name", for example
    ''' "[Measures].[Sales] | line1.xml".
    ''' </summary>
    Private Sub MG_Set_Predefined_Measure_String()
        'Re-set the items
        Dim mycstrItems As New CPStrings
        For Each mgEntryItem As MGEntry In MGd.Formats
            mycstrItems.Add(mgEntryItem.MeasureUniqueName + " | " + mgEntryItem.MGfileName)
        Next
        ' The old list is replaced as a whole rather than merged with the new entries.
        MGPredefined = mycstrItems
    End Sub

#End Region


#End Region


#End Region

#Region "MGdef AND strings"
    ''' <summary>
    ''' This private accessor reads and writes the same MGd field that the minigraph methods use.
    ''' </summary>
    Private Property MGdef As MGDefinition
        Get
            Return MGd
        End Get
        Set(value As MGDefinition)
            MGd = value
        End Set
    End Property
    ''' <summary>
    ''' A value set here is overwritten the next time MG_Set_Predefined_Measure_String runs.
    ''' </summary>
    Public Property MGpredefinitions As CPStrings
        Get
            Return MGPredefined
        End Get
        Set(value As CPStrings)
            MGPredefined = value
        End Set
    End Property

#End Region

#Region "Viewing and MG Display"

#End Region
End Class
End Namespace
