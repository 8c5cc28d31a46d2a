' Lays out a partial result grid for a query result. It picks the format string each measure
' displays, sizes the fixed header rows and columns from the panel and the row and column
' hierarchies, and then configures a C1FlexGrid to match. It also reports how many extra header
' columns and rows are added for user groups, row numbers and column numbers.
' PreparePartialGridInfo fills the count fields that CorrectFixedRowCols and PreparePartialGrid
' later adjust and apply, so it has to run before them.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryStaticResult
        Implements ITableResult

#Region " QueryStaticResult class information "

#End Region



#Region " QueryStaticResult class procedures"

        ''' <summary>
        ''' Sets FormatStringToUse on every measure. When IsNonFormatedValue is set, the
        ''' short-without-zeros format wins over the short format. If neither short flag applies, or
        ''' values are formatted, the user format string is used when the measure asks for it, and
        ''' the original format string otherwise.
        ''' </summary>
        Private Sub measuresPrepare()
            Dim drMember As QueryMeasure
            For Each drMember In QueryMeasures
                If IsNonFormatedValue AndAlso IsFormatShortNoZeros Then
                    'ova se koga go vadevme presmetaniot rezultat
                    drMember.FormatStringToUse = drMember.FormatStringShortNonZeros
                ElseIf IsNonFormatedValue AndAlso IsFormatShort Then
                    'ova se koga go vadevme presmetaniot rezultat
                    drMember.FormatStringToUse = drMember.FormatStringShort
                ElseIf IsNonFormatedValue Then
                    'ova se koga go vadevme presmetaniot rezultat
                    If drMember.UseFormatStringUser Then
                        drMember.FormatStringToUse = drMember.FormatStringUser
                    Else
                        drMember.FormatStringToUse = drMember.FormatStringOriginal
                    End If
                Else
                    If drMember.UseFormatStringUser Then
                        drMember.FormatStringToUse = drMember.FormatStringUser
                    Else
                        drMember.FormatStringToUse = drMember.FormatStringOriginal
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns False when creating roughly MyGDICount more GDI objects would reach the limit
        ''' that GDICounter reads as RegistryGDICount. For example, a count of 9000 plus the default
        ''' 1000 against a limit of 10000 gives 10000 &gt;= 10000, so the result is False.
        ''' </summary>
        Private Function ShowIconsonGrid(Optional ByVal MyGDICount As Integer = 1000) As Boolean

            Dim myReg As New GDICounter
            If myReg Is Nothing Then

                Return False


            End If

            If myReg.GDICount + MyGDICount >= myReg.RegistryGDICount Then

                Return False

            End If


            Return True


        End Function

        ''' <summary>
        ''' Copies the panel's sizes, then raises the fixed row count to at least the number of
        ''' column hierarchies, and the fixed column count to at least the number of row
        ''' hierarchies. For example, a panel FixedRowCount of 1 with 3 column hierarchies becomes
        ''' 3. An empty column collection, or missing or empty row hierarchies, ends the method
        ''' early and keeps whatever was set by then.
        ''' </summary>
        Protected Overridable Sub PreparePartialGridInfo()
            Dim temp2 As Integer
            Dim temp1 As Integer

            mvarFixedRowCount = mvarQueryStaticReportPanel.FixedRowCount
            mvarFixedColumnCount = mvarQueryStaticReportPanel.FixedColumnCount
            mvarRowCount = mvarQueryStaticReportPanel.RowCount
            mvarColumnCount = mvarQueryStaticReportPanel.ColumnCount

            temp1 = 0
            If mvarColumnHeirarchies Is Nothing Then
                'exit procedure 
            Else
                If mvarColumnHeirarchies.Count <= 0 Then Exit Sub
                temp1 = temp1 + mvarColumnHeirarchies.Count
                If temp1 >= mvarFixedRowCount Then
                    mvarFixedRowCount = temp1
                End If

                temp2 = 0
                If mvarRowHeirarchies Is Nothing Then Exit Sub
                If mvarRowHeirarchies.Count <= 0 Then Exit Sub
                temp2 = temp2 + mvarRowHeirarchies.Count
                If temp2 >= mvarFixedColumnCount Then
                    mvarFixedColumnCount = temp2

                End If


            End If
        End Sub

        Private Property IsItFirstPass() As Boolean
            Get
                Return bIsItFirstPass
            End Get

            Set(ByVal Value As Boolean)
                bIsItFirstPass = Value
            End Set
        End Property
        ''' <summary>
        ''' Only the first write made while FRFbool is set is kept, and later writes are ignored.
        ''' This keeps the baseline fixed row count from before any extra header rows were added.
        ''' </summary>
        Private Property FixedRowsFast_original() As Integer
            Get
                Return mvarFixedRowsFast_original
            End Get

            Set(ByVal Value As Integer)
                If FRFbool Then
                    FRFbool = False
                    mvarFixedRowsFast_original = Value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Like FixedRowsFast_original, it keeps only the first fixed column count written while
        ''' FCFbool is set.
        ''' </summary>
        Private Property FixedColsFast_original() As Integer
            Get
                Return mvarFixedColsFast_original
            End Get

            Set(ByVal Value As Integer)
                If FCFbool Then
                    FCFbool = False
                    mvarFixedColsFast_original = Value
                End If
            End Set
        End Property
        ''' <summary>
        ''' The first call stores the current fixed counts as the baseline. Every call then resets
        ''' the counts to that baseline before adding the extras, so calling it again does not add
        ''' the extra columns and rows twice. Extras are added only when column hierarchies exist.
        ''' For example, a baseline of 2 columns and 1 row, with user groups, row numbers and column
        ''' numbers all on, gives 5 columns and 2 rows.
        ''' </summary>
        Private Sub CorrectFixedRowCols()
            FixedColsFast_original = mvarFixedColumnCount

            FixedRowsFast_original = mvarFixedRowCount
            mvarFixedColumnCount = FixedColsFast_original
            mvarFixedRowCount = FixedRowsFast_original
            If ((RowHeirarchies IsNot Nothing) AndAlso (RowHeirarchies.Count > 0) AndAlso _
                (ColumnHeirarchies IsNot Nothing) AndAlso (ColumnHeirarchies.Count > 0)) Then

                If DoIHaveUserGroups Then mvarFixedColumnCount += 1
                If DoIHaveRowNumbers Then mvarFixedColumnCount += 1
                If DoIHaveColNumbers Then
                    mvarFixedColumnCount += 1
                    mvarFixedRowCount += 1
                End If

            ElseIf ((ColumnHeirarchies IsNot Nothing) AndAlso (ColumnHeirarchies.Count > 0)) Then

                If DoIHaveUserGroups Then mvarFixedColumnCount += 1
                If DoIHaveRowNumbers Then mvarFixedColumnCount += 1
                If DoIHaveColNumbers Then
                    mvarFixedColumnCount += 1
                    mvarFixedRowCount += 1
                End If

            End If
        End Sub
        ''' <summary>
        ''' Rebuilds the grid from scratch: it clears it, blanks the DataStyle format and sets an
        ''' 8.25 pt font that keeps the current family and style.
        ''' </summary>
        Protected Overridable Sub PreparePartialGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Dim NewFont As Font
            Dim cs As C1.Win.C1FlexGrid.CellStyle

            GridHelperClass.ClearGrid(MyGridControl)

            If (MyGridControl.Styles IsNot Nothing) AndAlso (MyGridControl.Styles.Count > 0) Then
                For Each cs In MyGridControl.Styles
                    If (cs.Name = "DataStyle") Then
                        MyGridControl.Styles(cs.Name).Format = ""
                        Exit For
                    End If
                Next
            End If
            NewFont = New Font(MyGridControl.Font.FontFamily, 8.25F, MyGridControl.Font.Style)

            With MyGridControl
                ' Must run before the counts below, because it changes the fixed row and column
                ' counts they use.
                CorrectFixedRowCols()
                .Font = NewFont

                .Cols.Count = mvarColumnCount + mvarFixedColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount
                ' A Tree.Column of -1 means no column shows the outline tree.
                .Tree.Column = -1

                ' Na C1FlexGrid kontrolata ne si dozvoleno da ima samo 1 fiksiran red,
                ' tuka sme go popravile toa.
                If mvarFixedRowCount >= .Rows.Count Then
                    .Rows.Count = mvarFixedRowCount + 1
                    ' The added row is given zero height, so it takes up no visible space.
                    .Rows(mvarFixedRowCount).Height = 0
                End If

                .Rows.Fixed = mvarFixedRowCount

                ' Na C1FlexGrid kontrolata ne si dozvoleno da ima samo 1 fiksirana kolona,
                ' tuka sme go popravile toa.
                If mvarFixedColumnCount >= .Cols.Count Then
                    .Cols.Count = mvarFixedColumnCount + 1
                    .Cols(mvarFixedColumnCount).Width = 0
                End If

                ' The header columns are frozen rather than fixed. They stay in view while
                ' scrolling but are not marked as fixed columns.
                .Cols.Fixed = 0
                .AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Both
                .Cols.Frozen = mvarFixedColumnCount
            End With

        End Sub


        ''' <summary>
        ''' Counts row numbers, column numbers and SimpleGrid mode, but not user groups. Any
        ''' exception is swallowed, and the count built up to that point is returned.
        ''' </summary>
        Public ReadOnly Property GridFixedColumnNumberCorrection() As Integer Implements ITableResult.GridFixedColumnNumberCorrection
            Get
                Dim iFixedColumCorectionNumber As Integer = 0
                Try

                    If (DoIHaveRowNumbers) Then iFixedColumCorectionNumber += 1
                    If (DoIHaveColNumbers) Then iFixedColumCorectionNumber += 1
                    If (mvarDisplayMode = DisplayModeEnum.SimpleGrid) Then iFixedColumCorectionNumber += 1

                Catch ex As Exception

                End Try


                Return iFixedColumCorectionNumber

            End Get
        End Property

        ''' <summary>
        ''' Matches the number of extra fixed columns that CorrectFixedRowCols adds, one each for
        ''' user groups, row numbers and column numbers.
        ''' </summary>
        Public ReadOnly Property GridColumnNumberCorrection() As Integer Implements ITableResult.GridColumnNumberCorrection
            Get
                Dim iFixedColumCorectionNumber As Integer = 0
                If (DoIHaveUserGroups) Then iFixedColumCorectionNumber += 1
                If (DoIHaveRowNumbers) Then iFixedColumCorectionNumber += 1
                If (DoIHaveColNumbers) Then iFixedColumCorectionNumber += 1
                Return iFixedColumCorectionNumber

            End Get
        End Property


        ''' <summary>
        ''' Matches the single extra fixed row that CorrectFixedRowCols adds when column numbers are
        ''' shown.
        ''' </summary>
        Public ReadOnly Property GridRowNumberCorrection() As Integer Implements ITableResult.GridRowNumberCorrection
            Get
                Dim iFixedColumCorectionNumber As Integer = 0
                If (DoIHaveColNumbers) Then iFixedColumCorectionNumber += 1
                Return iFixedColumCorectionNumber

            End Get
        End Property

        ''' <summary>
        ''' Leaves out the user groups column. For example, user groups plus row numbers gives 2 - 1
        ''' = 1.
        ''' </summary>
        Private ReadOnly Property GridColumnSumsNumberCorrection() As Integer
            Get
                Dim iColumnSumsNumberCorrection As Integer = GridColumnNumberCorrection
                If (DoIHaveUserGroups) Then
                    iColumnSumsNumberCorrection -= 1
                End If
                Return iColumnSumsNumberCorrection
            End Get

        End Property

        Private ReadOnly Property GridRowSumsNumberCorrection() As Integer
            Get
                Return GridRowNumberCorrection
            End Get

        End Property
#End Region

    End Class
End Namespace
