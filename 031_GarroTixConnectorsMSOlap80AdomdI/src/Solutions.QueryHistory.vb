' Reads and writes a saved query's table display settings in an XML document: five table style
' strings, an empty-area style, a results display mode and a list of per-measure exception styles.
' Each setting lives in an XmlElement field whose text is kept as its first CDATA child, or for
' the mode as a "value" attribute. Getters fall back to an empty string or ResultsMatrix when
' anything is missing, while style setters create their element under mvarItemRoot on first use
' and then save Parent.QueryDocument to Parent.ItemFile, so each assignment rewrites the file.
' Exception entries are appended under one container element by AddExceptionMember, cleared by
' RemoveExceptions or the MyReCreate flag, and saved only when the caller's mySave asks for it.
' The element fields and mvarItemRoot must already hold nodes of Parent.QueryDocument before these
' members run.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Xml.Schema
Partial Public Class QueryHistory
    Inherits BaseObject
    Implements IQueryStatistics, IQueryTableStyle, IQueryDisplayMode, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization

#Region "Data members"

#End Region
#Region "Methods"
#Region "Set of procedures which Add, Change or Remove Query parts which are defined in the Document Schema"
#Region "Query Table Style"
    ''' <summary>
    ''' The text is stored as a CDATA section so markup in it needs no escaping; a missing element
    ''' reads as an empty string.
    ''' </summary>
    Public Property QueryTableDataStyle() As String Implements IQueryTableStyle.QueryTableDataStyle
        Get
            ' Each guard below returns the empty string, so a missing element, an element with no
            ' children and an element whose first child isn't CDATA all read the same way.
            Dim rtnVal As String = ""
            If (mvarItemQueryTableDataStyle Is Nothing) Then Return rtnVal
            If (mvarItemQueryTableDataStyle.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQueryTableDataStyle.ChildNodes.Count <= 0) Then Return rtnVal
            ' The first child is matched by its runtime type name, and only a CDATA section
            ' counts; a plain text or element child leaves the result empty.
            If (mvarItemQueryTableDataStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQueryTableDataStyle.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            ' Reads are trimmed but the setter stores Value as given, so assigning "  bold "
            ' writes that text with its spaces into the file and reads back as "bold".
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            ' On the first assignment the element is created, appended as the last child of
            ' mvarItemRoot and kept in the field, so later reads and writes use it directly;
            ' element order in the file follows the order in which the styles were first set.
            If mvarItemQueryTableDataStyle Is Nothing Then
                mvarItemQueryTableDataStyle = CType(Parent.QueryDocument, XmlDocument).CreateElement("DataStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableDataStyle)
                Dim myCdata As XmlCDataSection
                myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                mvarItemQueryTableDataStyle.AppendChild(myCdata)
                ' Every branch that changes the document saves it at once, so each assignment is a
                ' full write of Parent.ItemFile.
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                ' The element exists but has no children: a fresh CDATA section holding Value
                ' becomes its only child.
                If (mvarItemQueryTableDataStyle.ChildNodes Is Nothing) <> False Or mvarItemQueryTableDataStyle.ChildNodes.Count <= 0 Then
                    Dim myCdata As XmlCDataSection
                    myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                    mvarItemQueryTableDataStyle.AppendChild(myCdata)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    ' Only an existing CDATA first child is overwritten; if the first child is of
                    ' another node type the value is left unchanged and the file is not saved.
                    If mvarItemQueryTableDataStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim myCdata As XmlCDataSection
                        myCdata = CType(mvarItemQueryTableDataStyle.ChildNodes.Item(0), XmlCDataSection)
                        myCdata.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same read and write rules as QueryTableDataStyle, kept in a "TableRowHeaderStyle" element
    ''' under mvarItemRoot.
    ''' </summary>
    Public Property QueryTableRowHeaderStyle() As String Implements IQueryTableStyle.QueryTableRowHeaderStyle
        Get
            Dim myValue As String = ""
            If mvarItemQueryTableRowHeaderStyle Is Nothing Then Return myValue
            If mvarItemQueryTableRowHeaderStyle.ChildNodes Is Nothing Then Return myValue
            If mvarItemQueryTableRowHeaderStyle.ChildNodes.Count <= 0 Then Return myValue
            If mvarItemQueryTableRowHeaderStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim myCdata As XmlCDataSection
                myCdata = CType(mvarItemQueryTableRowHeaderStyle.ChildNodes.Item(0), XmlCDataSection)
                myValue = myCdata.Value
            End If
            ' Trimmed on read only; the stored CDATA keeps any surrounding spaces from the setter.
            Return myValue.Trim
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableRowHeaderStyle Is Nothing Then
                mvarItemQueryTableRowHeaderStyle = CType(Parent.QueryDocument, XmlDocument).CreateElement("TableRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderStyle)
                Dim myCdata As XmlCDataSection
                myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                mvarItemQueryTableRowHeaderStyle.AppendChild(myCdata)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQueryTableRowHeaderStyle.ChildNodes Is Nothing) <> False Or mvarItemQueryTableRowHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim myCdata As XmlCDataSection
                    myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                    mvarItemQueryTableRowHeaderStyle.AppendChild(myCdata)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If mvarItemQueryTableRowHeaderStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim myCdata As XmlCDataSection
                        myCdata = CType(mvarItemQueryTableRowHeaderStyle.ChildNodes.Item(0), XmlCDataSection)
                        myCdata.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same read and write rules as QueryTableDataStyle, kept in a "TableColumnHeaderStyle" element
    ''' under mvarItemRoot.
    ''' </summary>
    Public Property QueryTableColumnHeaderStyle() As String Implements IQueryTableStyle.QueryTableColumnHeaderStyle
        Get
            Dim myValue As String = ""
            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then Return myValue
            If mvarItemQueryTableColumnHeaderStyle.ChildNodes Is Nothing Then Return myValue
            If mvarItemQueryTableColumnHeaderStyle.ChildNodes.Count <= 0 Then Return myValue
            If mvarItemQueryTableColumnHeaderStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim myCdata As XmlCDataSection
                myCdata = CType(mvarItemQueryTableColumnHeaderStyle.ChildNodes.Item(0), XmlCDataSection)
                myValue = myCdata.Value
            End If
            Return myValue.Trim
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then
                mvarItemQueryTableColumnHeaderStyle = CType(Parent.QueryDocument, XmlDocument).CreateElement("TableColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderStyle)
                Dim myCdata As XmlCDataSection
                myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                mvarItemQueryTableColumnHeaderStyle.AppendChild(myCdata)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQueryTableColumnHeaderStyle.ChildNodes Is Nothing) <> False Or mvarItemQueryTableColumnHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim myCdata As XmlCDataSection
                    myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                    mvarItemQueryTableColumnHeaderStyle.AppendChild(myCdata)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    ' A non-CDATA first child makes this assignment a no-op, with no save.
                    If mvarItemQueryTableColumnHeaderStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim myCdata As XmlCDataSection
                        myCdata = CType(mvarItemQueryTableColumnHeaderStyle.ChildNodes.Item(0), XmlCDataSection)
                        myCdata.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same read and write rules as QueryTableDataStyle, kept in a "TableExtraRowHeaderStyle"
    ''' element under mvarItemRoot.
    ''' </summary>
    Public Property QueryTableExtraRowHeaderStyle() As String Implements IQueryTableStyle.QueryTableExtraRowHeaderStyle
        Get
            Dim myValue As String = ""
            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then Return myValue
            If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes Is Nothing Then Return myValue
            If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Count <= 0 Then Return myValue
            If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim myCdata As XmlCDataSection
                myCdata = CType(mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Item(0), XmlCDataSection)
                myValue = myCdata.Value
            End If
            Return myValue.Trim
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
                mvarItemQueryTableExtraRowHeaderStyle = CType(Parent.QueryDocument, XmlDocument).CreateElement("TableExtraRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraRowHeaderStyle)
                Dim myCdata As XmlCDataSection
                myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                mvarItemQueryTableExtraRowHeaderStyle.AppendChild(myCdata)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQueryTableExtraRowHeaderStyle.ChildNodes Is Nothing) <> False Or mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim myCdata As XmlCDataSection
                    myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                    mvarItemQueryTableExtraRowHeaderStyle.AppendChild(myCdata)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim myCdata As XmlCDataSection
                        myCdata = CType(mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Item(0), XmlCDataSection)
                        myCdata.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same read and write rules as QueryTableDataStyle, kept in a "TableExtraColumnHeaderStyle"
    ''' element under mvarItemRoot.
    ''' </summary>
    Public Property QueryTableExtraColumnHeaderStyle() As String Implements IQueryTableStyle.QueryTableExtraColumnHeaderStyle
        Get
            Dim myValue As String = ""
            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then Return myValue
            If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes Is Nothing Then Return myValue
            If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Count <= 0 Then Return myValue
            If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim myCdata As XmlCDataSection
                myCdata = CType(mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Item(0), XmlCDataSection)
                myValue = myCdata.Value
            End If
            Return myValue.Trim
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
                mvarItemQueryTableExtraColumnHeaderStyle = CType(Parent.QueryDocument, XmlDocument).CreateElement("TableExtraColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraColumnHeaderStyle)
                Dim myCdata As XmlCDataSection
                myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(myCdata)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes Is Nothing) <> False Or mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim myCdata As XmlCDataSection
                    myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                    mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(myCdata)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim myCdata As XmlCDataSection
                        myCdata = CType(mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Item(0), XmlCDataSection)
                        myCdata.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The mode is read from the "value" attribute of mvarItemTableResultsDisplay and matched
    ''' against the enum member names; every missing, blank or unmatched case yields ResultsMatrix.
    ''' </summary>
    Public Property QueryTableResultsMode() As GridResultsModeEnum Implements IQueryDisplayMode.QueryTableResultsMode
        Get
            If mvarItemTableResultsDisplay Is Nothing Then Return GridResultsModeEnum.ResultsMatrix
            ' Only the first attribute is examined, so "value" is honoured just when it comes
            ' before any other attribute on the element.
            If mvarItemTableResultsDisplay.Attributes.Count <= 0 Then Return GridResultsModeEnum.ResultsMatrix
            If mvarItemTableResultsDisplay.Attributes.Item(0).Name <> "value" Then Return GridResultsModeEnum.ResultsMatrix
            If mvarItemTableResultsDisplay.Attributes.Item(0).Value Is Nothing Then Return GridResultsModeEnum.ResultsMatrix
            ' Blank text is rejected after trimming, but the Select below compares the untrimmed
            ' text, so " ResultsRowName" matches no case and falls to ResultsMatrix.
            If mvarItemTableResultsDisplay.Attributes.Item(0).Value.Trim = "" Then Return GridResultsModeEnum.ResultsMatrix
            Select Case mvarItemTableResultsDisplay.Attributes.Item(0).Value
                Case GridResultsModeEnum.ResultsMatrix.ToString
                    Return GridResultsModeEnum.ResultsMatrix
                Case GridResultsModeEnum.ResultsOnlyMatrixWithTotals.ToString
                    Return GridResultsModeEnum.ResultsOnlyMatrixWithTotals
                Case GridResultsModeEnum.ResultsFilteringQuery.ToString
                    Return GridResultsModeEnum.ResultsFilteringQuery
                ' Two stored names map to one mode: text "ResultsFlattened" reads back as
                ' ResultsDrillDown, so a mode saved as flattened is reported as drill-down.
                Case GridResultsModeEnum.ResultsDrillDown.ToString, GridResultsModeEnum.ResultsFlattened.ToString
                    Return GridResultsModeEnum.ResultsDrillDown
                Case GridResultsModeEnum.ResultsRowName.ToString
                    Return GridResultsModeEnum.ResultsRowName
                Case GridResultsModeEnum.ResultsGridAxisMatrix.ToString
                    Return GridResultsModeEnum.ResultsGridAxisMatrix
                Case GridResultsModeEnum.ResultsGridMeasureCaption.ToString
                    Return GridResultsModeEnum.ResultsGridMeasureCaption
                Case GridResultsModeEnum.ResultsGridMeasureNameCaption.ToString
                    Return GridResultsModeEnum.ResultsGridMeasureNameCaption
                Case GridResultsModeEnum.ResultsGridMeasureMinMaxCaption.ToString
                    Return GridResultsModeEnum.ResultsGridMeasureMinMaxCaption
                Case GridResultsModeEnum.ResultsGridMeasureStatistic.ToString
                    Return GridResultsModeEnum.ResultsGridMeasureStatistic
                ' Any other text, including names of enum members not listed above, reads as
                ' ResultsMatrix.
                Case Else
                    Return GridResultsModeEnum.ResultsMatrix
            End Select
        End Get
        Set(ByVal Value As GridResultsModeEnum)
            ' Unlike the style setters, this one doesn't create its element, so
            ' mvarItemTableResultsDisplay must already exist or SetAttribute throws a
            ' NullReferenceException. SetAttribute replaces an existing "value" attribute in
            ' place, and the written text is read back only when GridResultsModeNames.WrittenName
            ' returns one of the names matched in the getter.
            mvarItemTableResultsDisplay.SetAttribute("value", GridResultsModeNames.WrittenName(Value))
            Parent.QueryDocument.Save(Parent.ItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Same read and write rules as QueryTableDataStyle, kept in an "EmptyArea" element under
    ''' mvarItemRoot.
    ''' </summary>
    Public Property QueryTableEmptyAreaStyle() As String Implements IQueryTableStyle.QueryTableEmptyAreaStyle
        Get
            Dim myValue As String = ""
            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then Return myValue
            If mvarItemQueryTableEmptyAreaStyle.ChildNodes Is Nothing Then Return myValue
            If mvarItemQueryTableEmptyAreaStyle.ChildNodes.Count <= 0 Then Return myValue
            If mvarItemQueryTableEmptyAreaStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim myCdata As XmlCDataSection
                myCdata = CType(mvarItemQueryTableEmptyAreaStyle.ChildNodes.Item(0), XmlCDataSection)
                myValue = myCdata.Value
            End If
            Return myValue.Trim
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then
                mvarItemQueryTableEmptyAreaStyle = CType(Parent.QueryDocument, XmlDocument).CreateElement("EmptyArea")
                mvarItemRoot.AppendChild(mvarItemQueryTableEmptyAreaStyle)
                Dim myCdata As XmlCDataSection
                myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                mvarItemQueryTableEmptyAreaStyle.AppendChild(myCdata)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQueryTableEmptyAreaStyle.ChildNodes Is Nothing) <> False Or mvarItemQueryTableEmptyAreaStyle.ChildNodes.Count <= 0 Then
                    Dim myCdata As XmlCDataSection
                    myCdata = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Value)
                    mvarItemQueryTableEmptyAreaStyle.AppendChild(myCdata)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If mvarItemQueryTableEmptyAreaStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim myCdata As XmlCDataSection
                        myCdata = CType(mvarItemQueryTableEmptyAreaStyle.ChildNodes.Item(0), XmlCDataSection)
                        myCdata.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
#End Region
#Region "Query Exception Styles"
    ''' <summary>
    ''' Empties the exception container, leaving the container element itself in place so
    ''' AddExceptionMember can refill it. Without a container there's nothing to clear and nothing
    ''' is saved.
    ''' </summary>
    Public Sub RemoveExceptions(Optional ByVal mySave As Boolean = True) Implements IQueryTableStyle.RemoveExceptions
        If mvarItemQueryExceptionsStyle Is Nothing Then Exit Sub
        If Not mvarItemQueryExceptionsStyle.ChildNodes Is Nothing Then
            If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then
                ' XmlNode.RemoveAll drops the container's attributes along with every
                ' QueryAxisMember child.
                mvarItemQueryExceptionsStyle.RemoveAll()
            End If
        End If
        ' Saves by default, whereas AddExceptionMember defaults to not saving; pass False to batch
        ' the clear with later additions and save once.
        If mySave Then Parent.QueryDocument.Save(Parent.ItemFile)
    End Sub
    ''' <summary>
    ''' Appends one QueryAxisMember entry describing a measure's exception bounds and the styles for
    ''' values above the maximum and below the minimum. It exits silently when the container is
    ''' missing or isn't the "QueryExceptionsStyles" element, so a wrong field leaves the document
    ''' unchanged rather than failing.
    ''' </summary>
    Public Sub AddExceptionMember(ByVal MyMember As QueryMeasure, ByVal MyMaxStyle As String, ByVal MyMinStyle As String, Optional ByVal MyReCreate As Boolean = False, Optional ByVal mySave As Boolean = False, Optional ByVal UzmiM As String = "") Implements IQueryTableStyle.AddExceptionMember
        If mvarItemQueryExceptionsStyle Is Nothing Then Exit Sub
        If mvarItemQueryExceptionsStyle.Name.Equals("QueryExceptionsStyles") = False Then Exit Sub
        ' MyReCreate clears all existing entries first, also when this measure has no exception.
        ' Passing True on the first call and False on the rest rebuilds the list from scratch.
        ' There is no duplicate check, so adding the same measure twice gives two entries.
        If MyReCreate Then
            If Not mvarItemQueryExceptionsStyle Is Nothing Then
                If Not mvarItemQueryExceptionsStyle.ChildNodes Is Nothing Then
                    If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then
                        mvarItemQueryExceptionsStyle.RemoveAll()
                    End If
                End If
            End If
        End If
        ' A measure without an exception adds no entry, and because this exit comes before the
        ' save, mySave True then writes nothing either, even if MyReCreate just cleared the list
        ' in memory.
        If (MyMember.IsExceptionDefined = False) Then Exit Sub
        Dim myItemMember As System.Xml.XmlElement
        Dim myItemElement As System.Xml.XmlElement
        Dim myItemCDATA As System.Xml.XmlCDataSection
        ' The entry gets six children in fixed order: unique name, caption, max style, min style,
        ' max value and min value, each stored as CDATA.
        myItemMember = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryAxisMember")
        myItemElement = CType(Parent.QueryDocument, XmlDocument).CreateElement("MemberUniqueName")
        myItemCDATA = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(MyMember.MeasureName)
        myItemElement.AppendChild(myItemCDATA)
        myItemMember.AppendChild(myItemElement)

        myItemElement = CType(Parent.QueryDocument, XmlDocument).CreateElement("MemberCaption")
        myItemCDATA = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(MyMember.MeasureCaption)
        myItemElement.AppendChild(myItemCDATA)
        myItemMember.AppendChild(myItemElement)

        myItemElement = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryExceptionMaxStyle")
        myItemCDATA = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(MyMaxStyle)
        myItemElement.AppendChild(myItemCDATA)
        myItemMember.AppendChild(myItemElement)

        myItemElement = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryExceptionMinStyle")
        myItemCDATA = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(MyMinStyle)
        myItemElement.AppendChild(myItemCDATA)
        myItemMember.AppendChild(myItemElement)

        myItemElement = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryExceptionMaxValue")
        ' XmlConvert writes numbers in culture-invariant form, so a maximum of 1234.5 is stored as
        ' "1234.5" whatever the machine's decimal separator.
        myItemCDATA = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Xml.XmlConvert.ToString(MyMember.MaximumValue))
        myItemElement.AppendChild(myItemCDATA)
        myItemMember.AppendChild(myItemElement)

        myItemElement = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryExceptionMinValue")
        myItemCDATA = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection(Xml.XmlConvert.ToString(MyMember.MinimumValue))
        myItemElement.AppendChild(myItemCDATA)
        myItemMember.AppendChild(myItemElement)

        ' New entries go at the end, so the stored order matches the order of the calls.
        mvarItemQueryExceptionsStyle.AppendChild(myItemMember)

        ' mySave defaults to False, so a caller adding several measures can pass True on the last
        ' call, or call Parent.QueryDocument.Save itself, to write the file once.
        If mySave Then Parent.QueryDocument.Save(Parent.ItemFile)
    End Sub
    ''' <summary>
    ''' Returns the mvarQueryExceptions field as it stands; RemoveExceptions and AddExceptionMember
    ''' change only the XML container and never assign this field.
    ''' </summary>
    Public ReadOnly Property QueryExceptions() As QueryExceptions Implements IQueryTableStyle.QueryExceptions
        Get
            Return mvarQueryExceptions
        End Get
    End Property
#End Region
#End Region
#End Region
End Class
