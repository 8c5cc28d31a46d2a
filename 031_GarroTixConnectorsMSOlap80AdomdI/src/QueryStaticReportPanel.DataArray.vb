' Turns the data axis of a query result, held as XML, into a two-dimensional array of report cells
' that other code reads by grid position. Both versions of GetDataArray look under the field
' mvarItemDataAxis for a QueryAxisMembers element. They build an array sized by RowCount and
' ColumnCount whose lower bounds are FixedRowCount and FixedColumnCount, and fill every slot with
' a fresh visible cell. Then they copy each QueryAxisMember element's values into the cell that
' its Row and Column attributes address. The result is stored in the shared field mvarDataArray as
' well as returned, so each call replaces the array left by the previous one. The private overload
' does the same work and also sets a measure's data type to Double when a non-null cell names that
' measure.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Xml
Imports Microsoft
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix
Imports GarroTix.MiniGraph


Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryStaticReportPanelStyle
    Implements IQueryGraphStyle


#Region "Class Level Declarations"

    '====================================================================
    ' Class Level Declarations
    '====================================================================

#End Region

#Region "Methods"

    '====================================================================
    ' Methods
    '====================================================================


    Public Function GetDataArray() As Array
        ' Grid dimensions are read once from the panel's properties. The fixed counts become the
        ' array's lower bounds, so the data area is indexed from FixedRowCount and
        ' FixedColumnCount upward.
        Dim MyRowCount As Integer = Me.RowCount
        Dim MyColumnCount As Integer = Me.ColumnCount
        Dim MyFixedRowCount As Integer = Me.FixedRowCount
        Dim MyFixedColumnCount As Integer = Me.FixedColumnCount

        Dim MyXMLElement As XmlElement
        Dim MyDataRowElement As XmlElement
        Dim MyXMLAttribute As XmlAttribute

        Dim MyReportCell As QueryStaticReportCell
        Dim MyCellElement As XmlElement
        Dim MyCDataSection As XmlCDataSection

        ' Example: with RowCount 3, ColumnCount 2, FixedRowCount 1 and FixedColumnCount 1, the
        ' array accepts rows 1 to 3 and columns 1 to 2, and index 0 in either dimension is out of
        ' range.
        Dim MyArrayLengths() As Integer = New Integer() {MyRowCount, MyColumnCount}
        Dim MyArrayBounds() As Integer = New Integer() {MyFixedRowCount, MyFixedColumnCount}
        Dim MyROW As Integer
        Dim MyColumn As Integer
        Dim MyCount As Integer
        Dim MyItemCount As Integer
        Dim MyAttribute As String

        Dim myEx As Exception

        ' The field is cleared before any check, so every early return below hands back Nothing
        ' and also drops whatever array an earlier call built.
        If mvarDataArray Is Nothing = False Then mvarDataArray = Nothing
        ' The query document is not read here; it only has to exist. The axis element must be
        ' named QueryDataAxis and have children, otherwise no array is made.
        If Me.QueryStaticReport.QueryDocument Is Nothing Then Return mvarDataArray
        If mvarItemDataAxis Is Nothing Then Return mvarDataArray
        If mvarItemDataAxis.Name.Equals("QueryDataAxis") = False Then Return mvarDataArray
        If mvarItemDataAxis.ChildNodes Is Nothing Then Return mvarDataArray
        If mvarItemDataAxis.ChildNodes.Count <= 0 Then Return mvarDataArray

        Dim MyQueryAxisMembers As XmlElement = Nothing

        ' Only the first child named QueryAxisMembers is used. The axis's children are expected to
        ' be elements, since the loop variable is typed XmlElement and this loop has no Try around
        ' it.
        For Each MyXMLElement In mvarItemDataAxis.ChildNodes
            If MyXMLElement.Name.Equals("QueryAxisMembers") Then
                MyQueryAxisMembers = MyXMLElement
                Exit For
            End If
        Next
        ' A members element with no children also yields Nothing, so an empty result never
        ' produces a grid of blank cells.
        If MyQueryAxisMembers Is Nothing Then Return mvarDataArray
        If MyQueryAxisMembers.ChildNodes Is Nothing Then Return mvarDataArray
        If MyQueryAxisMembers.ChildNodes.Count <= 0 Then Return mvarDataArray


        ' Array.CreateInstance is needed to give the array non-zero lower bounds. Every slot gets
        ' a new visible cell before any member is read, so an in-range GetValue never returns
        ' Nothing, and positions no member names still hold a blank cell.
        mvarDataArray = Array.CreateInstance(GetType(QueryStaticReportCell), MyArrayLengths, MyArrayBounds)
        MyItemCount = MyFixedRowCount
        ' MyROW and MyCount only count iterations here; MyItemCount and MyColumn carry the real
        ' indices, starting at the lower bounds.
        For MyROW = 0 To MyRowCount - 1
            MyColumn = MyFixedColumnCount
            For MyCount = 0 To MyColumnCount - 1
                MyReportCell = New QueryStaticReportCell
                MyReportCell.Visible = True
                mvarDataArray.SetValue(MyReportCell, MyItemCount, MyColumn)
                MyColumn = MyColumn + 1
            Next
            MyItemCount = MyItemCount + 1
        Next

        ' Each QueryAxisMember describes one cell; children with other names are ignored. The
        ' position variables are reset for every member, so a missing, blank or non-numeric Row or
        ' Column attribute leaves that coordinate at 0.
        For Each MyDataRowElement In MyQueryAxisMembers.ChildNodes
            If MyDataRowElement.Name.Equals("QueryAxisMember") Then
                MyROW = 0 : MyColumn = 0 : MyCount = 0
                MyReportCell = Nothing
                Try
                    ' IsNumeric follows the current culture and accepts forms such as decimals,
                    ' while XmlConvert.ToInt32 accepts only plain integer text. A value such as
                    ' 1.5 passes the first test and then throws, which ends processing of this
                    ' member in the Catch below.
                    If MyDataRowElement.Attributes.Count > 0 Then
                        For Each MyXMLAttribute In MyDataRowElement.Attributes
                            MyAttribute = MyXMLAttribute.Name
                            Select Case MyAttribute
                                Case "Row"
                                    If MyXMLAttribute.Value Is Nothing Then
                                        MyROW = 0
                                    ElseIf MyXMLAttribute.Value.Trim = "" Then
                                        MyROW = 0
                                    ElseIf IsNumeric(MyXMLAttribute.Value) Then
                                        MyROW = XmlConvert.ToInt32(MyXMLAttribute.Value)
                                    End If
                                Case "Column"
                                    If MyXMLAttribute.Value Is Nothing Then
                                        MyColumn = 0
                                    ElseIf MyXMLAttribute.Value.Trim = "" Then
                                        MyColumn = 0
                                    ElseIf IsNumeric(MyXMLAttribute.Value) Then
                                        MyColumn = XmlConvert.ToInt32(MyXMLAttribute.Value)
                                    End If
                                Case "CellIndex"
                                    If MyXMLAttribute.Value Is Nothing Then
                                        MyCount = 0
                                    ElseIf MyXMLAttribute.Value.Trim = "" Then
                                        MyCount = 0
                                    ElseIf IsNumeric(MyXMLAttribute.Value) Then
                                        MyCount = XmlConvert.ToInt32(MyXMLAttribute.Value)
                                    End If

                            End Select
                        Next
                    End If
                    ' The attributes are absolute array indices, not offsets from the lower
                    ' bounds. In the example above, Row 2 and Column 1 select slot (2,1). A member
                    ' with no Row attribute asks for row 0, GetValue throws, and the member is
                    ' skipped. When two members name the same position, the later one's elements
                    ' are written over the same cell object.
                    MyReportCell = mvarDataArray.GetValue(MyROW, MyColumn)
                    MyReportCell.CellRow = MyROW
                    MyReportCell.CellColumn = MyColumn
                    ' Child elements are matched by name. A child's text is read only when its
                    ' first child is a CDATA section, so a value given as plain text leaves the
                    ' property unchanged. An element with no children sets an empty string, or
                    ' marks the cell null for the value elements.
                    If MyDataRowElement.ChildNodes.Count > 0 Then
                        For Each MyCellElement In MyDataRowElement.ChildNodes
                            Select Case MyCellElement.Name
                                Case "CellFormattedValue"
                                    If MyCellElement.ChildNodes Is Nothing Then MyReportCell.CellFormattedValue = ""
                                    If MyCellElement.ChildNodes.Count <= 0 Then MyReportCell.CellFormattedValue = ""

                                    If MyCellElement.ChildNodes.Count > 0 AndAlso MyCellElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyCDataSection = MyCellElement.ChildNodes(0)
                                        MyReportCell.CellFormattedValue = MyCDataSection.Value
                                    End If
                                Case "CellValue"
                                    If MyCellElement.ChildNodes Is Nothing Then MyReportCell.CellIsNull = True
                                    If MyCellElement.ChildNodes.Count <= 0 Then MyReportCell.CellIsNull = True

                                    If MyCellElement.ChildNodes.Count > 0 AndAlso MyCellElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyCDataSection = MyCellElement.ChildNodes(0)

                                        If IsNumeric(MyCDataSection.Value) Then
                                            MyReportCell.CellValue = XmlConvert.ToDouble(MyCDataSection.Value)
                                        Else
                                            MyReportCell.CellIsNull = True
                                        End If
                                    End If
                                ' CV is handled exactly like CellValue. If both appear, the later
                                ' one's value is kept, and nothing in this method sets CellIsNull
                                ' back to False once either has set it.
                                Case "CV"
                                    If MyCellElement.ChildNodes Is Nothing Then MyReportCell.CellIsNull = True
                                    If MyCellElement.ChildNodes.Count <= 0 Then MyReportCell.CellIsNull = True

                                    If MyCellElement.ChildNodes.Count > 0 AndAlso MyCellElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyCDataSection = MyCellElement.ChildNodes(0)

                                        If IsNumeric(MyCDataSection.Value) Then
                                            MyReportCell.CellValue = XmlConvert.ToDouble(MyCDataSection.Value)
                                        Else
                                            MyReportCell.CellIsNull = True
                                        End If
                                    End If
                                ' CellMeasure is the key the private overload uses to find the
                                ' cell's measure in the QueryMeasures collection.
                                Case "CellMeasure"
                                    If MyCellElement.ChildNodes Is Nothing Then MyReportCell.CellMeasure = ""
                                    If MyCellElement.ChildNodes.Count <= 0 Then MyReportCell.CellMeasure = ""

                                    If MyCellElement.ChildNodes.Count > 0 AndAlso MyCellElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyCDataSection = MyCellElement.ChildNodes(0)
                                        MyReportCell.CellMeasure = MyCDataSection.Value
                                    End If
                                Case "CellMeasureCaption"
                                    If MyCellElement.ChildNodes Is Nothing Then MyReportCell.CellMeasureCaption = ""
                                    If MyCellElement.ChildNodes.Count <= 0 Then MyReportCell.CellMeasureCaption = ""

                                    If MyCellElement.ChildNodes.Count > 0 AndAlso MyCellElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyCDataSection = MyCellElement.ChildNodes(0)
                                        MyReportCell.CellMeasureCaption = MyCDataSection.Value
                                    End If

                            End Select
                        Next
                    End If
                Catch ex As Exception
                    ' A failure stops work on this member only: values already copied onto the
                    ' cell stay, and the loop moves on to the next member.
                    myEx = ex
                End Try
            End If
        Next
        ' The same array stays in mvarDataArray for other members of the class to read.
        Return mvarDataArray
    End Function


    ''' <summary>
    ''' Repeats the public method's parsing step for step and adds one step per member that updates
    ''' the caller's QueryMeasures collection. It also replaces mvarDataArray, so calling either
    ''' version discards the other's result.
    ''' </summary>
    Private Function GetDataArray(ByRef MyQueryMeasures As QueryMeasures) As Array
        Dim MyRowCount As Integer = Me.RowCount
        Dim MyColumnCount As Integer = Me.ColumnCount
        Dim MyFixedRowCount As Integer = Me.FixedRowCount
        Dim MyFixedColumnCount As Integer = Me.FixedColumnCount

        Dim MyXMLElement As XmlElement
        Dim MyDataRowElement As XmlElement
        Dim MyXMLAttribute As XmlAttribute

        Dim MyReportCell As QueryStaticReportCell
        Dim MyCellElement As XmlElement
        Dim MyCDataSection As XmlCDataSection

        ' Same shape as in the public version: lengths from RowCount and ColumnCount, lower bounds
        ' from the fixed counts.
        Dim MyArrayLengths() As Integer = New Integer() {MyRowCount, MyColumnCount}
        Dim MyArrayBounds() As Integer = New Integer() {MyFixedRowCount, MyFixedColumnCount}
        Dim MyROW As Integer
        Dim MyColumn As Integer
        Dim MyCount As Integer
        Dim MyItemCount As Integer
        Dim MyAttribute As String

        Dim myEx As Exception

        ' Clearing first means a failed guard leaves mvarDataArray as Nothing, and the measures
        ' collection is then left untouched.
        If mvarDataArray Is Nothing = False Then mvarDataArray = Nothing
        If Me.QueryStaticReport.QueryDocument Is Nothing Then Return mvarDataArray
        If mvarItemDataAxis Is Nothing Then Return mvarDataArray
        If mvarItemDataAxis.Name.Equals("QueryDataAxis") = False Then Return mvarDataArray
        If mvarItemDataAxis.ChildNodes Is Nothing Then Return mvarDataArray
        If mvarItemDataAxis.ChildNodes.Count <= 0 Then Return mvarDataArray

        Dim MyQueryAxisMembers As XmlElement = Nothing

        For Each MyXMLElement In mvarItemDataAxis.ChildNodes
            If MyXMLElement.Name.Equals("QueryAxisMembers") Then
                MyQueryAxisMembers = MyXMLElement
                Exit For
            End If
        Next
        If MyQueryAxisMembers Is Nothing Then Return mvarDataArray
        If MyQueryAxisMembers.ChildNodes Is Nothing Then Return mvarDataArray
        If MyQueryAxisMembers.ChildNodes.Count <= 0 Then Return mvarDataArray


        ' Every in-range slot is filled in advance, so the measure step below always has a cell to
        ' inspect once GetValue succeeds.
        mvarDataArray = Array.CreateInstance(GetType(QueryStaticReportCell), MyArrayLengths, MyArrayBounds)
        MyItemCount = MyFixedRowCount
        For MyROW = 0 To MyRowCount - 1
            MyColumn = MyFixedColumnCount
            For MyCount = 0 To MyColumnCount - 1
                MyReportCell = New QueryStaticReportCell
                MyReportCell.Visible = True
                mvarDataArray.SetValue(MyReportCell, MyItemCount, MyColumn)
                MyColumn = MyColumn + 1
            Next
            MyItemCount = MyItemCount + 1
        Next

        ' Positions and values are read with the same rules as in the public version: absolute
        ' indices, 0 for a missing or blank attribute, and content only from a leading CDATA
        ' section.
        For Each MyDataRowElement In MyQueryAxisMembers.ChildNodes
            If MyDataRowElement.Name.Equals("QueryAxisMember") Then
                MyROW = 0 : MyColumn = 0 : MyCount = 0
                MyReportCell = Nothing
                Try
                    If MyDataRowElement.Attributes.Count > 0 Then
                        For Each MyXMLAttribute In MyDataRowElement.Attributes
                            MyAttribute = MyXMLAttribute.Name
                            Select Case MyAttribute
                                Case "Row"
                                    If MyXMLAttribute.Value Is Nothing Then
                                        MyROW = 0
                                    ElseIf MyXMLAttribute.Value.Trim = "" Then
                                        MyROW = 0
                                    ElseIf IsNumeric(MyXMLAttribute.Value) Then
                                        MyROW = XmlConvert.ToInt32(MyXMLAttribute.Value)
                                    End If
                                Case "Column"
                                    If MyXMLAttribute.Value Is Nothing Then
                                        MyColumn = 0
                                    ElseIf MyXMLAttribute.Value.Trim = "" Then
                                        MyColumn = 0
                                    ElseIf IsNumeric(MyXMLAttribute.Value) Then
                                        MyColumn = XmlConvert.ToInt32(MyXMLAttribute.Value)
                                    End If
                                Case "CellIndex"
                                    If MyXMLAttribute.Value Is Nothing Then
                                        MyCount = 0
                                    ElseIf MyXMLAttribute.Value.Trim = "" Then
                                        MyCount = 0
                                    ElseIf IsNumeric(MyXMLAttribute.Value) Then
                                        MyCount = XmlConvert.ToInt32(MyXMLAttribute.Value)
                                    End If

                            End Select
                        Next
                    End If
                    ' An out-of-range position throws here, so that member neither fills a cell
                    ' nor affects any measure.
                    MyReportCell = mvarDataArray.GetValue(MyROW, MyColumn)
                    MyReportCell.CellRow = MyROW
                    MyReportCell.CellColumn = MyColumn
                    If MyDataRowElement.ChildNodes.Count > 0 Then
                        For Each MyCellElement In MyDataRowElement.ChildNodes
                            Select Case MyCellElement.Name
                                Case "CellFormattedValue"
                                    If MyCellElement.ChildNodes Is Nothing Then MyReportCell.CellFormattedValue = ""
                                    If MyCellElement.ChildNodes.Count <= 0 Then MyReportCell.CellFormattedValue = ""

                                    If MyCellElement.ChildNodes.Count > 0 AndAlso MyCellElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyCDataSection = MyCellElement.ChildNodes(0)
                                        MyReportCell.CellFormattedValue = MyCDataSection.Value
                                    End If
                                Case "CellValue"
                                    If MyCellElement.ChildNodes Is Nothing Then MyReportCell.CellIsNull = True
                                    If MyCellElement.ChildNodes.Count <= 0 Then MyReportCell.CellIsNull = True

                                    If MyCellElement.ChildNodes.Count > 0 AndAlso MyCellElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyCDataSection = MyCellElement.ChildNodes(0)

                                        If IsNumeric(MyCDataSection.Value) Then
                                            MyReportCell.CellValue = XmlConvert.ToDouble(MyCDataSection.Value)
                                        Else
                                            MyReportCell.CellIsNull = True
                                        End If
                                    End If
                                Case "CV"
                                    If MyCellElement.ChildNodes Is Nothing Then MyReportCell.CellIsNull = True
                                    If MyCellElement.ChildNodes.Count <= 0 Then MyReportCell.CellIsNull = True

                                    If MyCellElement.ChildNodes.Count > 0 AndAlso MyCellElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyCDataSection = MyCellElement.ChildNodes(0)

                                        If IsNumeric(MyCDataSection.Value) Then
                                            MyReportCell.CellValue = XmlConvert.ToDouble(MyCDataSection.Value)
                                        Else
                                            MyReportCell.CellIsNull = True
                                        End If
                                    End If
                                Case "CellMeasure"
                                    If MyCellElement.ChildNodes Is Nothing Then MyReportCell.CellMeasure = ""
                                    If MyCellElement.ChildNodes.Count <= 0 Then MyReportCell.CellMeasure = ""

                                    If MyCellElement.ChildNodes.Count > 0 AndAlso MyCellElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyCDataSection = MyCellElement.ChildNodes(0)
                                        MyReportCell.CellMeasure = MyCDataSection.Value
                                    End If
                                Case "CellMeasureCaption"
                                    If MyCellElement.ChildNodes Is Nothing Then MyReportCell.CellMeasureCaption = ""
                                    If MyCellElement.ChildNodes.Count <= 0 Then MyReportCell.CellMeasureCaption = ""

                                    If MyCellElement.ChildNodes.Count > 0 AndAlso MyCellElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyCDataSection = MyCellElement.ChildNodes(0)
                                        MyReportCell.CellMeasureCaption = MyCDataSection.Value
                                    End If

                            End Select
                        Next
                    End If
                    ' After all children are read, a cell whose CellIsNull is still False is
                    ' looked up by its CellMeasure name; the code treats a Nothing result as no
                    ' such measure. A found measure whose IsNumeric is False gets MeasureDataType
                    ' set to DbType.Double, so a single non-null cell is enough to make that
                    ' change.
                    If MyReportCell.CellIsNull = False Then
                        ' A Nothing or empty collection skips this step, so the member is then
                        ' handled exactly as in the public version.
                        If MyQueryMeasures Is Nothing = False AndAlso MyQueryMeasures.Count > 0 Then
                            If MyQueryMeasures(MyReportCell.CellMeasure) Is Nothing = False Then
                                If MyQueryMeasures(MyReportCell.CellMeasure).IsNumeric = False Then
                                    MyQueryMeasures(MyReportCell.CellMeasure).MeasureDataType = DbType.Double
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' An exception in either the cell reading or the measure update ends work on
                    ' this member. Changes already made to the cell or to the measure remain.
                    myEx = ex
                End Try
            End If
        Next
        ' Returns the array also stored in mvarDataArray, or Nothing when a guard above returned
        ' early.
        Return mvarDataArray
    End Function


#End Region

End Class
