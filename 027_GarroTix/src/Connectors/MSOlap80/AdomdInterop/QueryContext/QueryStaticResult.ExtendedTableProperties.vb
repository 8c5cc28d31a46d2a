Imports System.Runtime.InteropServices.Marshal
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Common.AlphaFormattedControls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
  Partial Public Class QueryStaticResult
    Implements ITableResult

#Region "Table General Properties Procedures"

#Region "SetColNumbers"
    Private Sub SetTableExtendedTableProperties_SetColNumbers(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
      'gives consecutive numbers to the columns
      'setting the same userdata on all columns as eplanation
      'giving index number as visible caption
      Dim MyStyleColumnFixed As C1.Win.C1FlexGrid.CellStyle
      Dim MyStyleRowFixed As C1.Win.C1FlexGrid.CellStyle
      Dim MyStyleExtraFixed As C1.Win.C1FlexGrid.CellStyle
      Dim MyStyleExtraRowFixed As C1.Win.C1FlexGrid.CellStyle

      MyStyleColumnFixed = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
      MyStyleRowFixed = StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
      MyStyleExtraFixed = StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")
      MyStyleExtraRowFixed = StyleFixedCol(MyGridControl, "TableExtraRowHeaderStyle")

      Dim myRowIndex, myColIndex As Integer
      Try
        ' A grid that is not a MultiSelectFlexGrid fails this cast. That skips all column tags and
        ' header styles in this block, but the row part below still runs.
        If Not CType(MyGridControl, GarroTix.WinForms.MultiSelectFlexGrid).IsCalcInitialized Then CType(MyGridControl, GarroTix.WinForms.MultiSelectFlexGrid).InitCalc()

        'set consecutive column ordinal numbers to the column userdata
        myRowIndex = 0
        For myColIndex = 0 To (mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount - 1)
          MyGridControl.SetUserData(0, myColIndex, "CWNH")
        Next

        'do the extra column headers paint
        For myColIndex = 0 To mvarFixedColumnCount - 1
          MyGridControl.SetCellStyle(myRowIndex, myColIndex, MyStyleRowFixed)
        Next
        ' This range also covers the sum columns. The next loop restyles them, so it has to stay
        ' after this one.
        For myColIndex = mvarFixedColumnCount To mvarFixedColumnCount + mvarColumnCount + mvarSumColumnCount - 1
          MyGridControl.SetCellStyle(myRowIndex, myColIndex, MyStyleRowFixed)
        Next
        'do the sum column headers style
        For myColIndex = (mvarFixedColumnCount + mvarColumnCount) To mvarFixedColumnCount + mvarColumnCount + mvarSumColumnCount - 1
          MyGridControl.SetCellStyle(myRowIndex, myColIndex, MyStyleExtraFixed)
        Next

      Catch ex As Exception
      End Try

      ' column numeric captions 
      Try

        'set the row header userdata 
        Dim myCurrentRow As Integer = 0
        'if i have datatype in the header then i have to put the row numbers to the esternal referenced table of 1 columns, not to the first
        If DisplayMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.FilterView Then
          ' In FilterView, column 0 is taken, so the row header goes in column 1.
          myCurrentRow = 1
        End If

        ' FixedRowCount - 1 is the last header row. With no fixed rows this addresses row -1, and
        ' the exception skips the rest of this block, including the Cols.Fixed setting.
        MyGridControl.SetUserData(mvarFixedRowCount - 1, myCurrentRow, "0WNH")
        myRowIndex = 1


        'do the row fixed head style
        For myDataRowIndex As Integer = 0 To mvarFixedRowCount - 1
          MyGridControl.SetCellStyle(myDataRowIndex, myCurrentRow, MyStyleRowFixed)
        Next

        For myDataRowIndex As Integer = mvarFixedRowCount To mvarFixedRowCount + mvarRowCount - 1
          MyGridControl.SetCellStyle(myDataRowIndex, myCurrentRow, MyStyleColumnFixed)
        Next

        'do the sum row style if sum exists
        If Me.mvarSumRowCount > 0 Then
          For myDataRowIndex As Integer = mvarFixedRowCount + mvarRowCount To mvarFixedRowCount + mvarRowCount + mvarSumRowCount - 1
            MyGridControl.SetCellStyle(myDataRowIndex, myCurrentRow, MyStyleExtraRowFixed)
            ' Sum rows take the extra style and an empty caption, so totals are never numbered.
            MyGridControl(myDataRowIndex, myCurrentRow) = ""
          Next
        End If

        'do the display mode setting
        If Me.DoIHaveColNumbers = True AndAlso Me.DoIHaveRowNumbers = True Then
          ' If neither numbering is on, Cols.Fixed keeps its previous value.
          MyGridControl.Cols.Fixed = 2
        ElseIf Me.DoIHaveColNumbers Then
          MyGridControl.Cols.Fixed = 1
        ElseIf Me.DoIHaveRowNumbers Then
          MyGridControl.Cols.Fixed = 1
        End If

      Catch ex As Exception
      End Try

      ' Runs after both blocks, even if one of them failed. It sits outside any Try, so its
      ' exceptions reach the caller.
      SetFlexCalc(MyGridControl)
    End Sub
#End Region

#Region "Filter View Execl Mode"
    Private Sub SetFilterViewExcelMode(ByRef myGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
      ' for the FilterView mode of expanding the cube ranges
      Dim myColumnCounter As Integer
      Try
        If Me.DoIHaveColNumbers Then
          ' Runs only when column numbers are shown. Clearing Format and DataType makes these
          ' columns show cell values unformatted.
          For myColumnCounter = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount + Me.SumColumnCount - 1
            myGridControl.Cols(myColumnCounter).Format = ""
            myGridControl.Cols(myColumnCounter).DataType = Nothing
          Next
        End If
      Catch ex As Exception
      End Try
    End Sub
#End Region

#Region "Show Bars on the Grid"
    Private Sub ShowBarsOnTheGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
      ' Every mode except Pareto uses OwnerDraw, which raises the grid's OwnerDrawCell event for
      ' painting bars. Pareto is drawn normally.
      If (Me.ResultsMode <> AdomdInterop.QueryContext.GridResultsModeEnum.ParetoQuery) Then
        MyGridControl.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
      Else
        MyGridControl.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.Normal
      End If
    End Sub
#End Region

#End Region

#Region "Table Properties Extended Procedures"

#Region "SetTableExtendedTableProperties_ColapsExpandExtraColumns"
    Private Sub SetTableExtendedTableProperties_ColapsExpandExtraColumns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
      Try
        Dim myColIndex As Integer
        ' Hides only the data columns. Fixed and sum columns stay visible, and nothing here shows
        ' hidden columns again.
        For myColIndex = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount - 1
          MyGridControl.Cols(myColIndex).Visible = False
        Next
      Catch ex As Exception
      End Try
    End Sub
#End Region

#Region "SetTableExtendedTableProperties_HideColumns"
    Private Sub SetTableExtendedTableProperties_HideColumns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
      Try
        ' Each entry must be a KeyValuePair(Of String, String). An entry that fails the cast or
        ' the insert is skipped without stopping the others.
        For Each myHidenCol As Object In HidenColsList
          Dim myOriginalAddress As String = ""
          Try
            Dim myCurrentCol As KeyValuePair(Of String, String) = CType(myHidenCol, KeyValuePair(Of String, String))
            myOriginalAddress = myCurrentCol.Key
            SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert(MyGridControl, myCurrentCol.Key, myCurrentCol.Value, False)
          Catch ex As Exception
          End Try
        Next
      Catch ex As Exception
      End Try
    End Sub
#End Region

#Region "SetTableExtendedTableProperties_SetRowHeight"
    Private Sub SetTableExtendedTableProperties_SetRowHeight(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
      Try
        ' setting the row height of the grid
        Dim myDataRowIndex As Integer
        ' Covers data and sum rows only. Header rows keep their own height.
        For myDataRowIndex = Me.FixedRowCount To Me.FixedRowCount + Me.RowCount + Me.SumRowCount - 1
          MyGridControl.Rows(myDataRowIndex).Height = RowHeight
        Next
      Catch ex As Exception
      End Try
    End Sub
#End Region

#Region "SetTableExtendedTableProperties_UserGroups"
    Public Sub SetTableExtendedTableProperties_SetUserGroups(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
      ' setting the column number of the User groups the hierarchy is sliced with
      Try
        Dim MyStyleColumnFixed As C1.Win.C1FlexGrid.CellStyle
        Dim MyStyleRowFixed As C1.Win.C1FlexGrid.CellStyle
        Dim MyStyleExtraFixed As C1.Win.C1FlexGrid.CellStyle

        MyStyleColumnFixed = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
        MyStyleRowFixed = StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
        MyStyleExtraFixed = StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")

        Dim myDataRowIndex As Integer
        Dim myDataColumnIndex As Integer
        Dim MyColNumber As Integer
        Dim myRowMember As QueryStaticReportMember

        myDataRowIndex = 0
        MyColNumber = 1
        Dim UserGroupsCaption As String = ""
        ' column numeric captions 

        'set the row header userdata 
        myDataColumnIndex = 0
        'if i have datatype in the header then i have to put the row numbers to the esternal referenced table of 1 columns, not to the first
        myDataColumnIndex = GridFixedColumnNumberCorrection
        MyGridControl.SetUserData(mvarFixedRowCount - 1, myDataColumnIndex, "UGRH")
        'do the row fixed head style
        For iRowcatIndex As Integer = 0 To mvarFixedRowCount - 1
          MyGridControl.SetCellStyle(iRowcatIndex, myDataColumnIndex, MyStyleRowFixed)
        Next

        ' Runs when the set width differs from the drawn width, for example when the column uses
        ' the grid default (-1). The column is then made resizable and autosized to its content.
        If MyGridControl.Cols.Item(myDataColumnIndex).Width <> MyGridControl.Cols.Item(myDataColumnIndex).WidthDisplay Then
          MyGridControl.Cols.Item(myDataColumnIndex).Width = 10
          MyGridControl.Cols.Item(myDataColumnIndex).Width = (-1)
          MyGridControl.Cols(myDataColumnIndex).AllowResizing = True
          MyGridControl.AutoSizeCol(myDataColumnIndex)
        End If
        ' Finds the fixed column whose header hierarchy is UserGroupsHierarchy. Without a match
        ' the members are read from column 1, the default set above.
        For myColIndex As Integer = 0 To mvarFixedColumnCount - 1
          If MyGridControl.GetUserData(mvarFixedRowCount - 1, myColIndex) IsNot Nothing AndAlso MyGridControl.GetUserData(mvarFixedRowCount - 1, myColIndex).GetType Is GetType(QueryStaticReportHierarchy) Then
            If CType(MyGridControl.GetUserData(mvarFixedRowCount - 1, myColIndex), QueryStaticReportHierarchy).HierarchyUniqueName = Me.UserGroupsHierarchy Then
              MyColNumber = myColIndex
              Exit For
            End If
          End If
        Next

        'do the sliced data collected from O2D2
        Dim isAnyRowMember As Boolean = False
        ' An empty collection leaves only the header styled. If UserGroupsCollection is Nothing,
        ' the exception ends the method silently.
        If Me.UserGroupsCollection.Count > 0 Then
          'a page of data collected from O2D2 is sliced- so page and sum page values are in fixed range
          For myDataRowIndex = mvarFixedRowCount To mvarFixedRowCount + mvarRowCount - 1
            ' Rows whose userdata is not a QueryStaticReportMember are left untouched, so they get
            ' no tag and no style.
            If (MyGridControl.GetUserData(myDataRowIndex, MyColNumber) IsNot Nothing) AndAlso (MyGridControl.GetUserData(myDataRowIndex, MyColNumber).GetType Is GetType(QueryStaticReportMember)) Then
              myRowMember = CType(MyGridControl.GetUserData(myDataRowIndex, MyColNumber), QueryStaticReportMember)
              If UserGroupsCollection.ContainsKey(myRowMember.MemberUniqueName) Then
                ' if I have a match in the user groups collection, then I put the sliced userGroups name , belonging to this cube member 
                MyGridControl.SetUserData(myDataRowIndex, myDataColumnIndex, "UGR")
                MyGridControl.SetCellStyle(myDataRowIndex, myDataColumnIndex, MyStyleColumnFixed)
                ' The text is UserGroupsName followed by the group value, e.g. "Group " & "A"
                ' gives "Group A". Rows without a match are tagged and styled, but their text
                ' stays.
                MyGridControl(myDataRowIndex, myDataColumnIndex) = Me.UserGroupsName & Me.UserGroupsCollection(myRowMember.MemberUniqueName).ToString
              Else
                MyGridControl.SetUserData(myDataRowIndex, myDataColumnIndex, "UGR")
                MyGridControl.SetCellStyle(myDataRowIndex, myDataColumnIndex, MyStyleColumnFixed)
              End If
            End If
          Next
          'do the sum row style if sum exists
          If Me.mvarSumRowCount > 0 Then
            For myDataRowIndex = mvarFixedRowCount + mvarRowCount To mvarFixedRowCount + mvarRowCount + mvarSumRowCount - 1
              MyGridControl.SetCellStyle(myDataRowIndex, myDataColumnIndex, MyStyleExtraFixed)
              MyGridControl(myDataRowIndex, myDataColumnIndex) = ""
            Next
          End If
        End If

      Catch ex As Exception
      End Try
    End Sub
#End Region

#Region "SetTableExtendedTableProperties_SetNewColumnOrders"
    Private Sub SetTableExtendedTableProperties_SetNewColumnOrders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
      Try
        Dim myOriginalIndex As Integer = 1
        Dim myCurrentCaption As String = ""
        Dim MyColNumberFound As Boolean = False
        Dim MyHierarhyName As String = ""

        ' Processes grid columns left to right, starting at GridColumnNumberCorrection.
        ' ColumnCollection keys are position strings: with a correction of 2, grid column 5 reads
        ' key "3". Move shifts the columns after the target, so later positions refer to the
        ' already reordered layout.
        For myCurrentIndex As Integer = 0 + GridColumnNumberCorrection To Me.ColumnCollection.Count - 1 + GridColumnNumberCorrection
          myCurrentCaption = ""
          ' A missing key throws KeyNotFoundException, which ends the whole reordering through the
          ' outer Catch. Columns reached before that stay moved.
          myCurrentCaption = Me.ColumnCollection((myCurrentIndex - GridColumnNumberCorrection).ToString)

          If myCurrentCaption = "" Then Continue For

          MyHierarhyName = ""
          If MyGridControl.GetUserData(FixedRowCount - 1, myCurrentIndex) IsNot Nothing Then
            If MyGridControl.GetUserData(FixedRowCount - 1, myCurrentIndex).GetType Is GetType(QueryStaticReportHierarchy) Then
              MyHierarhyName = CType(MyGridControl.GetUserData(FixedRowCount - 1, myCurrentIndex), QueryStaticReportHierarchy).HierarchyUniqueName
            ElseIf MyGridControl.GetUserData(FixedRowCount - 1, myCurrentIndex).GetType Is GetType(String) Then
              MyHierarhyName = CType(MyGridControl.GetUserData(FixedRowCount - 1, myCurrentIndex), String)
            End If

            '500 ezert kell, mert egyes esetben a sor hierarchia az utolso hierarchia nevet adja vissza - de hasonlo a szerkezete
            'ezert toltheti valaki az adatokat mindegyikbe
            If myCurrentCaption = MyHierarhyName OrElse MyHierarhyName.EndsWith(myCurrentCaption) Then Continue For

            'a currentcaption tartalmazza az eredeti oszlop headert
            'a myhierarchyName tartalmazza az oszlopban talalhato elem hierarchia nevet osszerendelesre

            '---- megkeresni ha valahol az az oszlop header az osszes oszlopra vizsgalva ----
            'ha nincs benne a fejlecek kozott akkor ott kell maradnia ahol van, ha az, tehat az eredeti helyen jeloli az elemet akkor ott is kell hagyni
            'ha talaltunk ilyen oszlop heades elemet akkor azzal helyettesiteni

            myOriginalIndex = -1
            For myColIndex As Integer = 0 + GridColumnNumberCorrection To Me.ColumnCollection.Count - 1 + GridColumnNumberCorrection
              'get the element header name from the userdata
              Dim myOriginalHierarchy As String = ""
              If MyGridControl.GetUserData(FixedRowCount - 1, myColIndex) IsNot Nothing Then
                If MyGridControl.GetUserData(FixedRowCount - 1, myColIndex).GetType Is GetType(QueryStaticReportHierarchy) Then
                  myOriginalHierarchy = CType(MyGridControl.GetUserData(FixedRowCount - 1, myColIndex), QueryStaticReportHierarchy).HierarchyUniqueName
                ElseIf MyGridControl.GetUserData(FixedRowCount - 1, myColIndex).GetType Is GetType(String) Then
                  myOriginalHierarchy = CType(MyGridControl.GetUserData(FixedRowCount - 1, myColIndex), String)
                End If

                '500 ezert kell, mert egyes esetben a sor hierarchia az utolso hierarchia nevet adja vissza - de hasonlo a szerkezete
                'ezert toltheti valaki az adatokat mindegyikbe
                If Not String.IsNullOrEmpty(myOriginalHierarchy) AndAlso (myCurrentCaption = myOriginalHierarchy Or myOriginalHierarchy.EndsWith(myCurrentCaption)) Then
                  ' The first matching column from the left wins, and it is moved into the current
                  ' position. Without a match the current column is left as is.
                  myOriginalIndex = myColIndex
                  Exit For
                End If
              End If
            Next

            '--- eredeti index a mikor az eredeti oszlop_caption a sor azonosito headerben megtalalhato- alapalaptal egyezo
            If myOriginalIndex > -1 Then MyGridControl.Cols(myOriginalIndex).Move(myCurrentIndex)
          End If
        Next

      Catch ex As Exception
      End Try
    End Sub
#End Region

#Region "SetTableExtendedTableProperties_SetRowNumbers"
    Private Sub SetTableExtendedTableProperties_SetRowNumbers(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
      Try
        'gives consecutive numbers to the rows
        'setting the same userdata on all columns as eplanation
        'giving index number as visible caption
        Dim MyStyleColumnFixed As C1.Win.C1FlexGrid.CellStyle
        Dim MyStyleRowFixed As C1.Win.C1FlexGrid.CellStyle
        Dim MyStyleExtraFixed As C1.Win.C1FlexGrid.CellStyle

        MyStyleColumnFixed = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
        MyStyleRowFixed = StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
        MyStyleExtraFixed = StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")

        Dim MyRowNumber As Integer = 0

        'if i have datatype in the header then i have to put the row numbers to the esternal referenced table of 1 columns
        If Me.DoIHaveColNumbers Then MyRowNumber = MyRowNumber + 1

        Dim myDataRowIndex As Integer
        Dim myDataColumnIndex As Integer = 0 + MyRowNumber

        ' Column 0 holds the column numbers when they are shown, so row numbers move to column 1.
        ' Cols.Fixed is later forced to 1 here, while SetColNumbers uses 2 when both are shown.
        MyGridControl.SetUserData(mvarFixedRowCount - 1, myDataColumnIndex, "RWNH")

        Dim myCurrentNumber As Integer = 1
        Dim UserGroupsCaption As String = ""
        Dim MyColNumberFound As Boolean = False

        'do the row fixed head style
        For iRowcatIndex As Integer = 0 To mvarFixedRowCount - 1
          MyGridControl.SetCellStyle(iRowcatIndex, myDataColumnIndex, MyStyleRowFixed)
        Next

        For myDataRowIndex = mvarFixedRowCount To mvarFixedRowCount + mvarRowCount - 1
          MyGridControl.SetUserData(myDataRowIndex, myDataColumnIndex, "RWNDN")
          MyGridControl.SetCellStyle(myDataRowIndex, myDataColumnIndex, MyStyleColumnFixed)
          ' Data rows are numbered from 1: with RowCount 3 they read "1", "2", "3". Sum rows get
          ' no number.
          MyGridControl(myDataRowIndex, myDataColumnIndex) = myCurrentNumber.ToString
          myCurrentNumber = myCurrentNumber + 1
        Next

        'do the sum row style if sum exists
        If Me.mvarSumRowCount > 0 Then
          For myDataRowIndex = mvarFixedRowCount + mvarRowCount To mvarFixedRowCount + mvarRowCount + mvarSumRowCount - 1
            MyGridControl.SetCellStyle(myDataRowIndex, myDataColumnIndex, MyStyleExtraFixed)
            MyGridControl(myDataRowIndex, myDataColumnIndex) = ""
          Next
        End If

        'do the display mode setting
        MyGridControl.Cols.Fixed = 1
      Catch ex As Exception
      End Try
    End Sub
#End Region

#End Region

#Region "Display Ranges"
    Public Sub DisplayRanges(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
      Try
        ' Without column hierarchies nothing is drawn. Exceptions from DisplayFastRanges are
        ' swallowed here.
        If Me.mvarColumnHeirarchies Is Nothing Then Exit Sub
        DisplayFastRanges(MyGridControl, MyIncludeData)
      Catch ex As Exception

      End Try
    End Sub
#End Region

  End Class
End Namespace
