' Appends QueryAxisMember elements to the XML held by QueryStaticReport.QueryDocument: one per
' row-axis member, or one per data cell. Each public method first checks that the document exists
' and that the class's axis element has the expected name and a QueryAxisMembers child. If any
' check fails, the method returns without writing. It then builds a QueryAxisMember with Row and
' Column attributes and a fixed sequence of child elements, each holding its text in a CDATA
' section, and appends it as the last child of QueryAxisMembers. The axis fields must therefore
' already point into that document before any of these methods is called.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports ADOMD = Microsoft.AnalysisServices.AdomdClient
Imports VB = Microsoft.VisualBasic
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryStaticReportPanelStyle
    Implements IQueryGraphStyle

#Region "Item Element Fields"

#End Region

#Region "Full Data Member Fields"

#End Region

    ''' <summary>
    ''' Adds one row-axis member. Row and Column default to 0, so calls that omit them all write 0
    ''' and 0. Nothing checks for duplicates, so calling twice with the same member appends two
    ''' identical elements.
    ''' </summary>
    Public Sub AddRowMember(ByRef MyMember As QueryContext.QueryTableParserMember, Optional ByVal MyRow As Integer = 0, Optional ByVal MyColumn As Integer = 0)
        If QueryStaticReport.QueryDocument Is Nothing Then Exit Sub
        If mvarItemRowAxis Is Nothing Then Exit Sub
        ' The guard accepts only an element named exactly QueryRowAxis; a missing or differently
        ' named axis makes the call a silent no-op rather than an error.
        If Not mvarItemRowAxis.Name.Equals("QueryRowAxis") Then Exit Sub
        If mvarItemRowAxis.ChildNodes Is Nothing Then Exit Sub
        If mvarItemRowAxis.ChildNodes.Count <= 0 Then Exit Sub
        Dim mvarItemAxisMembers As System.Xml.XmlElement = Nothing
        Dim mvarItemAxisMember As System.Xml.XmlElement
        ' Each child node is converted to XmlElement as the loop reaches it, so the children
        ' before the target must be elements. Only the first child named QueryAxisMembers is used.
        For Each mvarItemAxisMember In mvarItemRowAxis.ChildNodes
            If mvarItemAxisMember.Name.Equals("QueryAxisMembers") Then
                mvarItemAxisMembers = mvarItemAxisMember
                Exit For
            End If
        Next
        ' An axis element without a QueryAxisMembers child receives nothing, and no container is
        ' created for it.
        If mvarItemAxisMembers Is Nothing Then Exit Sub

        mvarItemAxisMember = QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
        mvarItemAxisMember.SetAttribute("Row", System.Xml.XmlConvert.ToString(MyRow))
        mvarItemAxisMember.SetAttribute("Column", System.Xml.XmlConvert.ToString(MyColumn))

        Dim mvarDataItem As System.Xml.XmlElement = QueryStaticReport.QueryDocument.CreateElement("DimensionName")
        Dim mvarDataValue As System.Xml.XmlCDataSection
        ' These member-level names are the fallbacks; both are replaced below whenever the member
        ' carries a Level.
        Dim mvarHierarchyName As String = MyMember.HierarchyUniqueName
        Dim mvarDimensionName As String = MyMember.DimensionUniqueName
        If Not (MyMember.Level Is Nothing) Then
            ' When the hierarchy's Name equals its UniqueName, the shown name is the Caption, or
            ' the bracket-stripped Name if the Caption is empty. Otherwise the plain Name is kept
            ' as it is.
            If MyMember.Level.Heirarchy.Name.Equals(MyMember.Level.Heirarchy.UniqueName) Then
                If Not MyMember.Level.Heirarchy.Caption.Equals("") Then
                    mvarHierarchyName = MyMember.Level.Heirarchy.Caption
                Else
                    ' Replace removes every bracket, not just the outer pair, so a name such as
                    ' [A].[B] becomes A.B.
                    mvarHierarchyName = Replace(MyMember.Level.Heirarchy.Name, "[", "")
                    mvarHierarchyName = Replace(mvarHierarchyName, "]", "")
                End If
            Else
                mvarHierarchyName = MyMember.Level.Heirarchy.Name
            End If
        End If
        ' Without a Level, DimensionName falls back to DimensionUniqueName, so the DimensionName
        ' and DimensionUniqueName elements then carry the same text.
        If Not (MyMember.Level Is Nothing) Then
            mvarDimensionName = MyMember.Level.Dimension.Name
        End If
        ' CDATA lets names containing brackets, ampersands or angle brackets go in without entity
        ' escaping.
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(mvarDimensionName)
        mvarDataItem.AppendChild(mvarDataValue)
        ' Children are appended in a fixed order that makes up the row-member layout:
        ' DimensionName, DimensionUniqueName, HeirarchyName, HeirarchyUniqueName, LevelUniqueName,
        ' LevelCaption, LevelDepth, MemberUniqueName, MemberCaption, MemberFullName.
        mvarItemAxisMember.AppendChild(mvarDataItem)

        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("DimensionUniqueName")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.DimensionUniqueName)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemAxisMember.AppendChild(mvarDataItem)

        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("HeirarchyName")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(mvarHierarchyName)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemAxisMember.AppendChild(mvarDataItem)

        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("HeirarchyUniqueName")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.HierarchyUniqueName)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemAxisMember.AppendChild(mvarDataItem)

        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("LevelUniqueName")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.LevelUniqueName)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemAxisMember.AppendChild(mvarDataItem)

        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("LevelCaption")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.LevelCaption)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemAxisMember.AppendChild(mvarDataItem)

        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("LevelDepth")
        ' XmlConvert writes the depth in invariant form, so the text does not vary with the
        ' machine's culture.
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(System.Xml.XmlConvert.ToString(MyMember.LevelDepth))
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemAxisMember.AppendChild(mvarDataItem)

        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("MemberUniqueName")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.UniqueName)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemAxisMember.AppendChild(mvarDataItem)

        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("MemberCaption")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.Caption)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemAxisMember.AppendChild(mvarDataItem)

        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("MemberFullName")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.FullName)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemAxisMember.AppendChild(mvarDataItem)

        ' The member is attached only after all of its children are built. An exception partway
        ' through therefore leaves the document without a half-filled element for this call.
        mvarItemAxisMembers.AppendChild(mvarItemAxisMember)
    End Sub

    ''' <summary>
    ''' Writes a whole block of cells from a two-dimensional array of QueryTableCell. Positions are
    ''' counted from the given start rather than read from the cells, unlike AddDataMembersSP, which
    ''' reads each cell's own position.
    ''' </summary>
    Public Sub AddDataMembersFull(ByRef MyDataArray As System.Array, ByVal MyStartRow As Integer, ByVal MyStartCol As Integer)
        If QueryStaticReport.QueryDocument Is Nothing Then Exit Sub
        If mvarItemDataAxis Is Nothing Then Exit Sub
        If Not mvarItemDataAxis.Name.Equals("QueryDataAxis") Then Exit Sub
        If mvarItemDataAxis.ChildNodes Is Nothing Then Exit Sub
        If mvarItemDataAxis.ChildNodes.Count <= 0 Then Exit Sub
        Dim mvarItemAxisMembers As System.Xml.XmlElement = Nothing
        Dim mvarItemAxisMember As System.Xml.XmlElement
        For Each mvarItemAxisMember In mvarItemDataAxis.ChildNodes
            If mvarItemAxisMember.Name.Equals("QueryAxisMembers") Then
                mvarItemAxisMembers = mvarItemAxisMember
                Exit For
            End If
        Next
        If mvarItemAxisMembers Is Nothing Then Exit Sub

        Dim mvarDataItem As System.Xml.XmlElement
        Dim mvarDataValue As System.Xml.XmlCDataSection
        Dim mvarCellData As QueryContext.QueryTableCell
        Dim mvarAxisRow As Integer
        Dim mvarAxisCol As Integer
        ' Any exception, such as an element that is not a QueryTableCell, a Nothing cell, or a
        ' CDbl that fails, ends the whole loop and is passed to the caller. Members already appended stay in the
        ' document, so the output can be partial.
        Try
            mvarAxisRow = MyStartRow
            ' The loop walks MyDataArray, which must be two-dimensional. Its own lower
            ' bounds are honoured, but the written Row and Column always count up from MyStartRow
            ' and MyStartCol. Example: bounds 0..1 by 0..2 with start 5 and 3 give six members, at
            ' rows 5 to 6 and columns 3 to 5.
            For vRows As Integer = MyDataArray.GetLowerBound(0) To MyDataArray.GetUpperBound(0)
                mvarAxisCol = MyStartCol
                For vCols As Integer = MyDataArray.GetLowerBound(1) To MyDataArray.GetUpperBound(1)
                    ' GetValue returns Object, and it is converted to QueryTableCell by this
                    ' assignment, so the array must hold only that type.
                    mvarCellData = MyDataArray.GetValue(vRows, vCols)
                    mvarItemAxisMember = QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
                    mvarItemAxisMember.SetAttribute("Row", System.Xml.XmlConvert.ToString(mvarAxisRow))
                    mvarItemAxisMember.SetAttribute("Column", System.Xml.XmlConvert.ToString(mvarAxisCol))
                    ' CellIndex comes from the cell itself and is independent of the written Row
                    ' and Column.
                    mvarItemAxisMember.SetAttribute("CellIndex", System.Xml.XmlConvert.ToString(mvarCellData.CellIndex))
                    mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellFormattedValue")
                    ' A Nothing formatted value still yields a CellFormattedValue element with an
                    ' empty CDATA section, so every cell carries the same four children.
                    If Not (mvarCellData.FormattedValueOriginal Is Nothing) Then
                        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(mvarCellData.FormattedValueOriginal)
                    Else
                        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection("")
                    End If
                    mvarDataItem.AppendChild(mvarDataValue)
                    mvarItemAxisMember.AppendChild(mvarDataItem)

                    mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellValue")
                    If Not (mvarCellData.ValueOriginal Is Nothing) Then
                        ' CellValue holds text only for a present value on a cell flagged numeric.
                        ' XmlConvert then writes the double in invariant form, so 1234.5 is
                        ' written as 1234.5 even where the local decimal separator is a comma.
                        If mvarCellData.IsNumericCell Then
                            mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(System.Xml.XmlConvert.ToString(CDbl(mvarCellData.ValueOriginal)))
                        Else
                            mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection("")
                        End If
                    Else
                        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection("")
                    End If
                    mvarDataItem.AppendChild(mvarDataValue)
                    mvarItemAxisMember.AppendChild(mvarDataItem)

                    ' CellMeasure and CellMeasureCaption are taken from the cell as they are, with
                    ' no Nothing substitution as is done for the formatted value.
                    mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellMeasure")
                    mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(mvarCellData.CellMeasure)
                    mvarDataItem.AppendChild(mvarDataValue)
                    mvarItemAxisMember.AppendChild(mvarDataItem)

                    mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellMeasureCaption")
                    mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(mvarCellData.CellMeasureCaption)
                    mvarDataItem.AppendChild(mvarDataValue)
                    mvarItemAxisMember.AppendChild(mvarDataItem)

                    mvarItemAxisMembers.AppendChild(mvarItemAxisMember)
                    ' The column counter advances once per array column and resets for each array
                    ' row, so written positions mirror array positions shifted by the start
                    ' values.
                    mvarAxisCol = mvarAxisCol + 1
                Next
                mvarAxisRow = mvarAxisRow + 1
            Next
        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its stack trace; the Try
            ' block changes nothing else.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes every cell of a two-dimensional QueryTableCell array, taking Row and Column from each
    ''' cell's CellRowOriginal and CellColumnOriginal. The array's shape and traversal order
    ''' therefore affect only the order of the elements, not their positions.
    ''' </summary>
    Public Sub AddDataMembersSP(ByRef MyDataArray As System.Array)
        If QueryStaticReport.QueryDocument Is Nothing Then Exit Sub
        If mvarItemDataAxis Is Nothing Then Exit Sub
        If Not mvarItemDataAxis.Name.Equals("QueryDataAxis") Then Exit Sub
        If mvarItemDataAxis.ChildNodes Is Nothing Then Exit Sub
        If mvarItemDataAxis.ChildNodes.Count <= 0 Then Exit Sub
        Dim mvarItemAxisMembers As System.Xml.XmlElement = Nothing
        Dim mvarItemAxisMember As System.Xml.XmlElement
        For Each mvarItemAxisMember In mvarItemDataAxis.ChildNodes
            If mvarItemAxisMember.Name.Equals("QueryAxisMembers") Then
                mvarItemAxisMembers = mvarItemAxisMember
                Exit For
            End If
        Next
        If mvarItemAxisMembers Is Nothing Then Exit Sub

        Dim mvarDataItem As System.Xml.XmlElement
        Dim mvarDataValue As System.Xml.XmlCDataSection
        Dim mvarAxisRow As Integer
        Dim mvarAxisCol As Integer
        Dim mvarCellData As QueryContext.QueryTableCell
        ' As in AddDataMembersFull, a failure on any cell ends the loop and is passed to the
        ' caller, and cells already written are kept.
        Try
            For vRows As Integer = MyDataArray.GetLowerBound(0) To MyDataArray.GetUpperBound(0)
                For vCols As Integer = MyDataArray.GetLowerBound(1) To MyDataArray.GetUpperBound(1)
                    mvarCellData = MyDataArray.GetValue(vRows, vCols)
                    ' Two cells that report the same original position produce two elements with
                    ' identical Row and Column attributes; no merge or check is made.
                    mvarAxisRow = mvarCellData.CellRowOriginal
                    mvarAxisCol = mvarCellData.CellColumnOriginal
                    mvarItemAxisMember = QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
                    mvarItemAxisMember.SetAttribute("Row", System.Xml.XmlConvert.ToString(mvarAxisRow))
                    mvarItemAxisMember.SetAttribute("Column", System.Xml.XmlConvert.ToString(mvarAxisCol))
                    mvarItemAxisMember.SetAttribute("CellIndex", System.Xml.XmlConvert.ToString(mvarCellData.CellIndex))
                    mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellFormattedValue")
                    If Not (mvarCellData.FormattedValueOriginal Is Nothing) Then
                        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(mvarCellData.FormattedValueOriginal)
                    Else
                        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection("")
                    End If
                    mvarDataItem.AppendChild(mvarDataValue)
                    mvarItemAxisMember.AppendChild(mvarDataItem)

                    mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellValue")
                    If Not (mvarCellData.ValueOriginal Is Nothing) Then
                        If mvarCellData.IsNumericCell Then
                            mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(System.Xml.XmlConvert.ToString(CDbl(mvarCellData.ValueOriginal)))
                        Else
                            mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection("")
                        End If
                    Else
                        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection("")
                    End If
                    mvarDataItem.AppendChild(mvarDataValue)
                    mvarItemAxisMember.AppendChild(mvarDataItem)

                    mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellMeasure")
                    mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(mvarCellData.CellMeasure)
                    mvarDataItem.AppendChild(mvarDataValue)
                    mvarItemAxisMember.AppendChild(mvarDataItem)

                    mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellMeasureCaption")
                    mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(mvarCellData.CellMeasureCaption)
                    mvarDataItem.AppendChild(mvarDataValue)
                    mvarItemAxisMember.AppendChild(mvarDataItem)

                    mvarItemAxisMembers.AppendChild(mvarItemAxisMember)
                Next
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adds a single cell from a QueryTableCell at a caller-given position, both defaulting to 0. A
    ''' Nothing cell is ignored, but only after the axis lookup has succeeded.
    ''' </summary>
    Public Sub AddDataMember(ByRef MyMember As QueryTableCell, Optional ByVal MyRow As Integer = 0, Optional ByVal MyCol As Integer = 0)
        If QueryStaticReport.QueryDocument Is Nothing Then Exit Sub
        If mvarItemDataAxis Is Nothing Then Exit Sub
        If Not mvarItemDataAxis.Name.Equals("QueryDataAxis") Then Exit Sub
        If mvarItemDataAxis.ChildNodes Is Nothing Then Exit Sub
        If mvarItemDataAxis.ChildNodes.Count <= 0 Then Exit Sub
        Dim mvarItemDataMembers As System.Xml.XmlElement = Nothing
        Dim mvarItemDataMember As System.Xml.XmlElement
        For Each mvarItemDataMember In mvarItemDataAxis.ChildNodes
            If mvarItemDataMember.Name.Equals("QueryAxisMembers") Then
                mvarItemDataMembers = mvarItemDataMember
                Exit For
            End If
        Next
        If mvarItemDataMembers Is Nothing Then Exit Sub
        If MyMember Is Nothing Then Exit Sub
        mvarItemDataMember = QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
        mvarItemDataMember.SetAttribute("Row", System.Xml.XmlConvert.ToString(MyRow))
        mvarItemDataMember.SetAttribute("Column", System.Xml.XmlConvert.ToString(MyCol))
        mvarItemDataMember.SetAttribute("CellIndex", System.Xml.XmlConvert.ToString(MyMember.CellIndex))
        Dim mvarDataItem As System.Xml.XmlElement = QueryStaticReport.QueryDocument.CreateElement("CellFormattedValue")
        ' Starting from an empty section means CellFormattedValue is still written when the
        ' formatted value is Nothing or of a type the Select does not handle.
        Dim mvarDataValue As System.Xml.XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
        Dim mvarDataNumber As Double
        If Not (MyMember.FormattedValueOriginal Is Nothing) Then
            ' The formatted value is written according to its runtime type. Integer, Long, Single,
            ' Double, Currency and Decimal are converted to Double and written invariantly, so a
            ' Decimal 12.50 becomes 12.5. A String is written as it is. Any other type, such as
            ' Short, Byte, Boolean or Date, leaves the section empty.
            Select Case VB.VarType(MyMember.FormattedValueOriginal)
                Case VB.VariantType.Integer, VB.VariantType.Single, VB.VariantType.Double, VB.VariantType.Currency, VB.VariantType.Decimal, VB.VariantType.Long
                    mvarDataNumber = MyMember.FormattedValueOriginal
                    If VB.IsNumeric(mvarDataNumber) Then mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(System.Xml.XmlConvert.ToString(mvarDataNumber))
                Case VB.VariantType.String
                    mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.FormattedValueOriginal)
            End Select
        End If
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemDataMember.AppendChild(mvarDataItem)
        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellValue")
        If Not (MyMember.ValueOriginal Is Nothing) Then
            ' Here the numeric test is applied to the value itself through
            ' CommonRoutines.IsNumericVariant, instead of the IsNumericCell flag used by the array
            ' methods.
            If CommonRoutines.IsNumericVariant(MyMember.ValueOriginal) Then
                ' CDbl followed by XmlConvert gives invariant text, so 0.25 is always written as
                ' 0.25.
                mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(System.Xml.XmlConvert.ToString(CDbl(MyMember.ValueOriginal)))
            Else
                mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection("")
            End If
        Else
            mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection("")
        End If
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemDataMember.AppendChild(mvarDataItem)
        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellMeasure")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.CellMeasure)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemDataMember.AppendChild(mvarDataItem)
        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellMeasureCaption")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.CellMeasureCaption)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemDataMember.AppendChild(mvarDataItem)

        mvarItemDataMembers.AppendChild(mvarItemDataMember)
    End Sub

    ''' <summary>
    ''' Adds a single cell taken straight from an ADOMD result. The index, row and column are all
    ''' supplied by the caller and default to 0, and the measure name, caption and numeric flag come
    ''' from MyQueryMeasure rather than from the cell.
    ''' </summary>
    Public Sub AddDataMember(ByRef MyMember As ADOMD.Cell, ByRef MyQueryMeasure As QueryContext.QueryMeasure, Optional ByVal MyCellIndex As Integer = 0, Optional ByVal MyRow As Integer = 0, Optional ByVal MyCol As Integer = 0)
        If QueryStaticReport.QueryDocument Is Nothing Then Exit Sub
        If mvarItemDataAxis Is Nothing Then Exit Sub
        If Not mvarItemDataAxis.Name.Equals("QueryDataAxis") Then Exit Sub
        If mvarItemDataAxis.ChildNodes Is Nothing Then Exit Sub
        If mvarItemDataAxis.ChildNodes.Count <= 0 Then Exit Sub
        Dim mvarItemDataMembers As System.Xml.XmlElement = Nothing
        Dim mvarItemDataMember As System.Xml.XmlElement
        For Each mvarItemDataMember In mvarItemDataAxis.ChildNodes
            If mvarItemDataMember.Name.Equals("QueryAxisMembers") Then
                mvarItemDataMembers = mvarItemDataMember
                Exit For
            End If
        Next
        If mvarItemDataMembers Is Nothing Then Exit Sub
        If MyMember Is Nothing Then Exit Sub
        mvarItemDataMember = QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
        mvarItemDataMember.SetAttribute("Row", System.Xml.XmlConvert.ToString(MyRow))
        mvarItemDataMember.SetAttribute("Column", System.Xml.XmlConvert.ToString(MyCol))
        mvarItemDataMember.SetAttribute("CellIndex", System.Xml.XmlConvert.ToString(MyCellIndex))
        Dim mvarDataItem As System.Xml.XmlElement = QueryStaticReport.QueryDocument.CreateElement("CellFormattedValue")
        Dim mvarDataValue As System.Xml.XmlCDataSection
        ' A Nothing FormattedValue is written as an empty CDATA section, keeping the element
        ' present.
        If Not (MyMember.FormattedValue Is Nothing) Then
            mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.FormattedValue)
        Else
            mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection("")
        End If
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemDataMember.AppendChild(mvarDataItem)

        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellValue")
        ' AndAlso checks the measure flag only when a value exists, so a Nothing value never
        ' reaches CDbl. A non-Nothing value on a numeric measure must convert to Double. If it
        ' does not, the exception leaves the method before the append, and nothing is added.
        If Not (MyMember.Value Is Nothing) AndAlso MyQueryMeasure.IsNumeric Then
            mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(System.Xml.XmlConvert.ToString(CDbl(MyMember.Value)))
        Else
            mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection("")
        End If
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemDataMember.AppendChild(mvarDataItem)
        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellMeasure")
        ' Both measure fields come from the QueryMeasure argument, so a cell passed with the wrong
        ' measure is labelled with that measure's name and caption.
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyQueryMeasure.MeasureName)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemDataMember.AppendChild(mvarDataItem)
        mvarDataItem = QueryStaticReport.QueryDocument.CreateElement("CellMeasureCaption")
        mvarDataValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyQueryMeasure.MeasureCaption)
        mvarDataItem.AppendChild(mvarDataValue)
        mvarItemDataMember.AppendChild(mvarDataItem)
        ' As in the other methods, the member is attached last, so a failure while building it
        ' leaves QueryAxisMembers unchanged.
        mvarItemDataMembers.AppendChild(mvarItemDataMember)
    End Sub

End Class
