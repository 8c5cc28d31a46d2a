' Stand-in for the spreadsheet program's COM automation object: written from the calls the
' program makes, not the maker's product. CreateObject("Excel.Application") finds this class by
' its ProgId. Workbooks are real .xls/.xlsx files, opened and saved by NPOI.
Imports System.IO
Imports System.Runtime.InteropServices
Imports NPOI.SS.UserModel

Namespace Microsoft.Office.Interop.Excel

    <ComVisible(True), ProgId("Excel.Application")>
    Public Class ApplicationClass
        Public ReadOnly Property Workbooks As New Workbooks()

        Public Sub Quit()
            For Each book As Workbook In Workbooks.Opened
                book.Close(False)
            Next
            Workbooks.Opened.Clear()
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly Opened As New List(Of Workbook)

        Public Function Open(ByVal Filename As String) As Workbook
            Dim book As New Workbook(Filename)
            Opened.Add(book)
            Return book
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly mvarPath As String
        Private mvarBook As IWorkbook

        Friend Sub New(ByVal path As String)
            mvarPath = path
            Using fs As New FileStream(path, FileMode.Open, FileAccess.Read)
                mvarBook = WorkbookFactory.Create(fs)
            End Using
        End Sub

        ''' <summary>A sheet by name, or by number: 0 and 1 both give the first sheet.</summary>
        Public ReadOnly Property Worksheets(ByVal Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then Return New Worksheet(mvarBook.GetSheet(CStr(Index)))
                ' Index 0 gives the first sheet in this stub, unlike Excel, where index 0 is out
                ' of range.
                Return New Worksheet(mvarBook.GetSheetAt(Math.Max(0, CInt(Index) - 1)))
            End Get
        End Property

        Public Sub Save()
            Using fs As New FileStream(mvarPath, FileMode.Create, FileAccess.Write)
                mvarBook.Write(fs)
            End Using
            ' Writing closes an .xlsx package, so the book is read again for later edits.
            Using fs As New FileStream(mvarPath, FileMode.Open, FileAccess.Read)
                mvarBook = WorkbookFactory.Create(fs)
            End Using
        End Sub

        ''' <summary>
        ''' With SaveChanges left out, this stub closes without saving, unlike Excel, which asks the
        ''' user when the book has unsaved changes.
        ''' </summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = False)
            If mvarBook Is Nothing Then Return
            If CBool(SaveChanges) Then Save()
            mvarBook.Close()
            mvarBook = Nothing
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly mvarSheet As ISheet

        Friend Sub New(ByVal sheet As ISheet)
            If sheet Is Nothing Then Throw New ArgumentException("No such worksheet.")
            mvarSheet = sheet
        End Sub

        ''' <summary>A cell's value; rows and columns count from 1.</summary>
        Public Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Object
            Get
                Dim r As IRow = mvarSheet.GetRow(RowIndex - 1)
                Dim c As ICell = If(r Is Nothing, Nothing, r.GetCell(ColumnIndex - 1))
                If c Is Nothing Then Return Nothing
                ' A date cell comes back as a Double serial number in this stub, unlike Excel,
                ' whose cell value gives a Date.
                If c.CellType = CellType.Numeric Then Return c.NumericCellValue
                If c.CellType = CellType.Boolean Then Return c.BooleanCellValue
                Return c.ToString()
            End Get
            Set(ByVal value As Object)
                Dim r As IRow = If(mvarSheet.GetRow(RowIndex - 1), mvarSheet.CreateRow(RowIndex - 1))
                Dim c As ICell = If(r.GetCell(ColumnIndex - 1), r.CreateCell(ColumnIndex - 1))
                If value Is Nothing Then
                    c.SetBlank()
                ElseIf TypeOf value Is Date Then
                    c.SetCellValue(CDate(value))
                ElseIf TypeOf value Is Boolean Then
                    c.SetCellValue(CBool(value))
                ElseIf TypeOf value Is String Then
                    c.SetCellValue(CStr(value))
                Else
                    c.SetCellValue(CDbl(value))
                End If
            End Set
        End Property
    End Class

End Namespace
