' Exposes a static report panel's table results mode, empty-area style, exception styles, display
' mode, panel type and graph settings as properties backed by XML elements in the query document
' held by QueryStaticReport. Each getter reads one element's first attribute, which must be named
' "value", or its first CDATA child, and falls back to a default when that is missing, blank or
' not recognised. Setters generally write the value back and save the whole document, while the
' exception methods save only when asked. Exception styles are written as QueryAxisMember elements
' by AddExceptionMember and are parsed into the QueryExceptions collection only when
' IsExceptionDefined is read. The graph-setting element is created on first access, and its own
' save requests reach the file only while SaveCPGraph2DSetting is set.
Imports System.Xml
Imports GarroTix.Common.Licensing
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Utility
Imports GarroTix.MiniGraph
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames

Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle, IQueryDisplayMode, IQueryStaticReportPanelStyle, IQueryGraphStyle

#Region "Variables"

    '<object type="table">
    '   <QueryExceptionsStyles>
    '       <QueryAxisMember>
    '           <MemberUniqueName><![CDATA[[Measures].[MasterData Failed Pageviews]]]></MemberUniqueName>
    '            <MemberCaption><![CDATA[MasterData Failed Pageviews]]></MemberCaption>
    '            <QueryExceptionMaxStyle><![CDATA[color:red]]></QueryExceptionMaxStyle>
    '            <QueryExceptionMinStyle><![CDATA[color:blue]]></QueryExceptionMinStyle>
    '        </QueryAxisMember>
    '        <QueryAxisMember>
    '            <MemberUniqueName><![CDATA[[Measures].[Page Requests]]]></MemberUniqueName>
    '            <MemberCaption><![CDATA[Page Requests]]></MemberCaption>
    '            <QueryExceptionMaxStyle><![CDATA[color:LightPink]]></QueryExceptionMaxStyle>
    '            <QueryExceptionMinStyle><![CDATA[color:LightBlue]]></QueryExceptionMinStyle>
    '        </QueryAxisMember>
    '    </QueryExceptionsStyles>
    '</object>

    'tip grafa

#End Region

#Region "IQueryTableStyle Members"

    ''' <summary>
    ''' The mode comes only from attribute 0 of the results-display element. A missing element, no
    ''' attributes, a first attribute with another name, or a blank value all give Classic. The text
    ''' is compared case-sensitively with each member's ToString, so "Pivot" gives Pivot but "pivot"
    ''' falls through to Classic.
    ''' </summary>
    Public Property QueryTableResultsMode() As QueryContext.GridResultsModeEnum Implements IQueryDisplayMode.QueryTableResultsMode
        Get
            If mvarItemTableResultsDisplay Is Nothing Then Return GridResultsModeEnum.[Classic]
            If mvarItemTableResultsDisplay.Attributes.Count <= 0 Then Return GridResultsModeEnum.[Classic]
            If Not mvarItemTableResultsDisplay.Attributes(0).Name = "value" Then Return GridResultsModeEnum.[Classic]
            If mvarItemTableResultsDisplay.Attributes(0).Value Is Nothing Then Return GridResultsModeEnum.[Classic]
            If mvarItemTableResultsDisplay.Attributes(0).Value.Trim = "" Then Return GridResultsModeEnum.[Classic]
            Dim MyType As String = mvarItemTableResultsDisplay.Attributes(0).Value
            If MyType = GridResultsModeEnum.[Classic].ToString Then Return GridResultsModeEnum.[Classic]
            If MyType = GridResultsModeEnum.[Pivot].ToString Then Return GridResultsModeEnum.[Pivot]
            If MyType = GridResultsModeEnum.[PivotWithTotals].ToString Then Return GridResultsModeEnum.[PivotWithTotals]
            ' Both the older MultiHeader name and MultiHeaderNew read as MultiHeaderNew. A stored
            ' "MultiHeader" therefore behaves as the new mode, but the text in the file stays
            ' unchanged until the setter writes "MultiHeaderNew".
            If MyType = GridResultsModeEnum.[MultiHeader].ToString OrElse MyType = GridResultsModeEnum.[MultiHeaderNew].ToString Then Return GridResultsModeEnum.[MultiHeaderNew]
            If MyType = GridResultsModeEnum.[TranspondedFlexiGrid].ToString Then Return GridResultsModeEnum.[TranspondedFlexiGrid]
            If MyType = GridResultsModeEnum.[FlexiGrid].ToString Then Return GridResultsModeEnum.[FlexiGrid]
            If MyType = GridResultsModeEnum.FlexiGrid_MonthHeader.ToString Then Return GridResultsModeEnum.FlexiGrid_MonthHeader
            If MyType = GridResultsModeEnum.MonthAndDayHeader.ToString Then Return GridResultsModeEnum.MonthAndDayHeader
            If MyType = GridResultsModeEnum.TranspondedMonthAndDayHeader.ToString Then Return GridResultsModeEnum.TranspondedMonthAndDayHeader
            If MyType = GridResultsModeEnum.FlexiGridExceptions.ToString Then Return GridResultsModeEnum.FlexiGridExceptions
            If MyType = GridResultsModeEnum.IndikatorTrending.ToString Then Return GridResultsModeEnum.IndikatorTrending
            If MyType = GridResultsModeEnum.TranspondedZoomRevealPackMonths.ToString Then Return GridResultsModeEnum.TranspondedZoomRevealPackMonths
            ' Any text not matched by the checks above reads as Classic, so an unreadable value
            ' never raises from this getter.
            Return GridResultsModeEnum.[Classic]
        End Get
        Set
            ' The element must already exist, since SetAttribute is called on it directly. The
            ' enum member's name is written and the whole document is saved on every assignment,
            ' even when the value is unchanged.
            mvarItemTableResultsDisplay.SetAttribute("value", Value.ToString)
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Only a CDATA section as the first child of the empty-area element is read. A missing
    ''' element, no children, or any other kind of first child yields an empty string.
    ''' </summary>
    Public Property QueryTableEmptyAreaStyle() As String Implements IQueryTableStyle.QueryTableEmptyAreaStyle
        Get
            Dim MyReturn As String = ""
            Dim MyItem As XmlCDataSection

            'nema ItemStyle - out
            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then Return MyReturn

            'nema CData - out
            If mvarItemQueryTableEmptyAreaStyle.ChildNodes Is Nothing Then Return MyReturn
            If mvarItemQueryTableEmptyAreaStyle.ChildNodes.Count <= 0 Then Return MyReturn

            ' The test compares the exact runtime type name, so a plain text node (XmlText)
            ' holding the same characters does not match and leaves MyReturn empty.
            If mvarItemQueryTableEmptyAreaStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                MyItem = CType(mvarItemQueryTableEmptyAreaStyle.ChildNodes.Item(0), XmlCDataSection)
                MyReturn = MyItem.Value
            End If

            ' The result is trimmed, so a stored " color:gray " reads as "color:gray". The setter
            ' stores the value untrimmed.
            Return MyReturn.Trim
        End Get
        Set(ByVal Value As String)
            ' A missing EmptyArea element is created under the root here.
            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then
                ' The new EmptyArea element is appended as the last child of the root. Its value
                ' is held in a CDATA section, which keeps style text such as color:red exactly as
                ' written.
                mvarItemQueryTableEmptyAreaStyle = QueryStaticReport.QueryDocument.CreateElement("EmptyArea")
                mvarItemRoot.AppendChild(mvarItemQueryTableEmptyAreaStyle)
                Dim MyElement As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableEmptyAreaStyle.AppendChild(MyElement)
                QueryStaticReport.SaveDocument()
            Else
                ' An element that exists but has no children gets a new CDATA child holding the
                ' value, and the document is saved.
                If (mvarItemQueryTableEmptyAreaStyle.ChildNodes Is Nothing) Or (mvarItemQueryTableEmptyAreaStyle.ChildNodes.Count <= 0) Then
                    Dim MyElement As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableEmptyAreaStyle.AppendChild(MyElement)
                    QueryStaticReport.SaveDocument()
                Else
                    ' When the first child is not a CDATA section, the value is not written and no
                    ' save takes place.
                    If mvarItemQueryTableEmptyAreaStyle.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim MyItem As XmlCDataSection = CType(mvarItemQueryTableEmptyAreaStyle.ChildNodes.Item(0), XmlCDataSection)
                        ' Updating the existing CDATA node in place keeps the element and its
                        ' child at their current positions in the document.
                        MyItem.Value = Value
                        QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set
    End Property

#End Region

#Region "Query Exceptions"

    ''' <summary>
    ''' Clears the stored exception members from the document and empties the in-memory collection.
    ''' XmlElement.RemoveAll drops the element's attributes as well as its children. Saving defaults
    ''' to True here, unlike AddExceptionMember where it defaults to False. A missing styles element
    ''' means nothing is cleared and nothing is saved.
    ''' </summary>
    Public Sub RemoveExceptions(Optional ByVal mySave As Boolean = True) Implements IQueryTableStyle.RemoveExceptions
        If mvarItemQueryExceptionsStyle Is Nothing Then Exit Sub

        If Not mvarItemQueryExceptionsStyle.ChildNodes Is Nothing Then
            If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then
                mvarItemQueryExceptionsStyle.RemoveAll()
            End If
        End If
        If Not mvarQueryExceptions Is Nothing Then
            If mvarQueryExceptions.Count > 0 Then
                mvarQueryExceptions.Clear()
            End If
        End If
        If (mySave) Then
            QueryStaticReport().SaveDocument()
        End If
    End Sub

    ''' <summary>
    ''' The method exits without changes when the styles element is missing or has another name,
    ''' and after MyReCreate's clearing when the member has no exception defined. Only the
    ''' document is changed here.
    ''' QueryExceptions reflects the new member after IsExceptionDefined is read.
    ''' </summary>
    Public Sub AddExceptionMember(ByVal MyMember As QueryContext.QueryMeasure, ByVal MyMaxStyle As String, ByVal MyMinStyle As String, _
                                  Optional ByVal MyReCreate As Boolean = False, Optional ByVal mySave As Boolean = False, Optional ByVal UzmiM As String = "") _
    Implements IQueryTableStyle.AddExceptionMember
        If mvarItemQueryExceptionsStyle Is Nothing Then Exit Sub
        If Not mvarItemQueryExceptionsStyle.Name.Equals("QueryExceptionsStyles") Then Exit Sub

        ' With MyReCreate the collection and all stored members are cleared first, so the call
        ' leaves exactly one member in the document, or none when the member has no exception.
        If MyReCreate Then
            If Not mvarQueryExceptions Is Nothing Then
                If mvarQueryExceptions.Count > 0 Then
                    mvarQueryExceptions.Clear()
                End If
            End If
            If Not mvarItemQueryExceptionsStyle.ChildNodes Is Nothing Then
                If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then
                    mvarItemQueryExceptionsStyle.RemoveAll()
                End If
            End If
        End If
        If Not MyMember.IsExceptionDefined Then Exit Sub

        '(createmember)

        '<MemberUniqueName><![CDATA[[Measures].[MasterData Failed Pageviews]]]></MemberUniqueName>
        '<MemberCaption><![CDATA[MasterData Failed Pageviews]]></MemberCaption>
        '<QueryExceptionMaxStyle><![CDATA[color:red]]></QueryExceptionMaxStyle>
        '<QueryExceptionMinStyle><![CDATA[color:blue]]></QueryExceptionMinStyle>

        Dim MyItem As XmlElement = QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
        '<MemberUniqueName><![CDATA[[Measures].[MasterData Failed Pageviews]]]></MemberUniqueName>
        Dim SubItem As XmlElement = QueryStaticReport.QueryDocument.CreateElement("MemberUniqueName")
        ' MeasureName is stored as MemberUniqueName, which IsExceptionDefined reads back into
        ' ItemUniqueName. MeasureCaption, stored next, becomes ItemName on the way back.
        Dim SubValue As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.MeasureName)
        SubItem.AppendChild(SubValue)
        MyItem.AppendChild(SubItem)

        '<MemberCaption><![CDATA[MasterData Failed Pageviews]]></MemberCaption>
        SubItem = QueryStaticReport.QueryDocument.CreateElement("MemberCaption")
        SubValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMember.MeasureCaption)
        SubItem.AppendChild(SubValue)
        MyItem.AppendChild(SubItem)

        '<QueryExceptionMaxStyle><![CDATA[color:red]]></QueryExceptionMaxStyle>
        SubItem = QueryStaticReport.QueryDocument.CreateElement("QueryExceptionMaxStyle")
        ' Both style strings are stored verbatim. An empty string still creates one empty CDATA
        ' child, which reads back as "" rather than being skipped.
        SubValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMaxStyle)
        SubItem.AppendChild(SubValue)
        MyItem.AppendChild(SubItem)

        '<QueryExceptionMinStyle><![CDATA[color:blue]]></QueryExceptionMinStyle>
        SubItem = QueryStaticReport.QueryDocument.CreateElement("QueryExceptionMinStyle")
        SubValue = QueryStaticReport.QueryDocument.CreateCDataSection(MyMinStyle)
        SubItem.AppendChild(SubValue)
        MyItem.AppendChild(SubItem)

        '<QueryExceptionMaxValue>
        SubItem = QueryStaticReport.QueryDocument.CreateElement("QueryExceptionMaxValue")
        SubValue = QueryStaticReport.QueryDocument.CreateCDataSection(XmlConvert.ToString(MyMember.MaximumValue))
        SubItem.AppendChild(SubValue)
        MyItem.AppendChild(SubItem)

        '<QueryExceptionMinValue>
        SubItem = QueryStaticReport.QueryDocument.CreateElement("QueryExceptionMinValue")
        SubValue = QueryStaticReport.QueryDocument.CreateCDataSection(XmlConvert.ToString(MyMember.MinimumValue))
        SubItem.AppendChild(SubValue)
        MyItem.AppendChild(SubItem)

        '</createmember>
        mvarItemQueryExceptionsStyle.AppendChild(MyItem)
        ' Without mySave the new member exists only in memory. A caller adding several members can
        ' pass False each time and save once at the end.
        If (mySave) Then
            QueryStaticReport().SaveDocument()
        End If

    End Sub

    ''' <summary>
    ''' Each read rebuilds mvarQueryExceptions from the document. It clears the collection, parses
    ''' every QueryAxisMember child into a new QueryException, keeps only those that pass
    ''' IsValidDocument, and returns whether any were kept. Callers must read this property before
    ''' QueryExceptions reflects the current document.
    ''' </summary>
    Public ReadOnly Property IsExceptionDefined() As Boolean Implements IQueryTableStyle.IsExceptionDefined
        Get
            If mvarItemQueryExceptionsStyle Is Nothing Then Return False
            If Not mvarItemQueryExceptionsStyle.Name.Equals("QueryExceptionsStyles") Then Return False
            If mvarItemQueryExceptionsStyle.ChildNodes Is Nothing Then Return False
            If mvarItemQueryExceptionsStyle.ChildNodes.Count = 0 Then Return False

            If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then
                mvarQueryExceptions.Clear()
                Dim OElement As XmlElement
                Dim SElement As XmlElement
                Dim MyItem As XmlCDataSection
                For Each OElement In mvarItemQueryExceptionsStyle.ChildNodes
                    ' Children with any other name are skipped. Within a member, the order of
                    ' sub-elements does not matter, because each one is matched by name in the
                    ' Select Case and unknown names are ignored.
                    If OElement.Name.Equals("QueryAxisMember") Then
                        If OElement.ChildNodes.Count > 0 Then
                            ' A sub-element that is absent altogether leaves the matching field of
                            ' this new object as its constructor set it.
                            Dim MyException As QueryException = New QueryException
                            For Each SElement In OElement.ChildNodes
                                Select Case SElement.Name
                                    Case "MemberUniqueName"
                                        ' For each text field, missing or empty content sets "",
                                        ' and a CDATA first child supplies the value. Any other
                                        ' kind of first child leaves the field unchanged.
                                        If SElement.ChildNodes Is Nothing Then
                                            MyException.ItemUniqueName = ""
                                        Else
                                            If SElement.ChildNodes.Count <= 0 Then
                                                MyException.ItemUniqueName = ""
                                            Else
                                                If SElement.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                    MyItem = CType(SElement.ChildNodes.Item(0), XmlCDataSection)
                                                    MyException.ItemUniqueName = MyItem.Value
                                                End If
                                            End If
                                        End If
                                    Case "MemberCaption"
                                        If SElement.ChildNodes Is Nothing Then
                                            MyException.ItemName = ""
                                        Else
                                            If SElement.ChildNodes.Count <= 0 Then
                                                MyException.ItemName = ""
                                            Else
                                                If SElement.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                    MyItem = CType(SElement.ChildNodes.Item(0), XmlCDataSection)
                                                    MyException.ItemName = MyItem.Value
                                                End If
                                            End If
                                        End If
                                    Case "QueryExceptionMaxStyle"
                                        If SElement.ChildNodes Is Nothing Then
                                            MyException.MaxStyle = ""
                                        Else
                                            If SElement.ChildNodes.Count <= 0 Then
                                                MyException.MaxStyle = ""
                                            Else
                                                If SElement.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                    MyItem = CType(SElement.ChildNodes.Item(0), XmlCDataSection)
                                                    MyException.MaxStyle = MyItem.Value
                                                End If
                                            End If
                                        End If
                                    Case "QueryExceptionMinStyle"
                                        If SElement.ChildNodes Is Nothing Then
                                            MyException.MinStyle = ""
                                        Else
                                            If SElement.ChildNodes.Count <= 0 Then
                                                MyException.MinStyle = ""
                                            Else
                                                If SElement.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                    MyItem = CType(SElement.ChildNodes.Item(0), XmlCDataSection)
                                                    MyException.MinStyle = MyItem.Value
                                                End If
                                            End If
                                        End If
                                    ' For the bounds, empty or non-numeric content marks the value
                                    ' as null instead of setting it. For example, "abc" sets
                                    ' IsMaxValueNull, while "12.5" sets MaxValue to 12.5.
                                    Case "QueryExceptionMaxValue"
                                        If SElement.ChildNodes Is Nothing Then
                                            MyException.IsMaxValueNull = True
                                        Else
                                            If SElement.ChildNodes.Count <= 0 Then
                                                MyException.IsMaxValueNull = True
                                            Else
                                                If SElement.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                    MyItem = CType(SElement.ChildNodes.Item(0), XmlCDataSection)
                                                    If IsNumeric(MyItem.Value) Then
                                                        MyException.MaxValue = XmlConvert.ToDouble(MyItem.Value)
                                                    Else
                                                        MyException.IsMaxValueNull = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    ' The lower bound follows the same rules as the maximum above,
                                    ' setting MinValue or IsMinValueNull.
                                    Case "QueryExceptionMinValue"
                                        If SElement.ChildNodes Is Nothing Then
                                            MyException.IsMinValueNull = True
                                        Else
                                            If SElement.ChildNodes.Count <= 0 Then
                                                MyException.IsMinValueNull = True
                                            Else
                                                If SElement.ChildNodes.Item(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                    MyItem = CType(SElement.ChildNodes.Item(0), XmlCDataSection)
                                                    If IsNumeric(MyItem.Value) Then
                                                        MyException.MinValue = XmlConvert.ToDouble(MyItem.Value)
                                                    Else
                                                        MyException.IsMinValueNull = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                End Select
                            Next
                            ' IsValidDocument alone decides which parsed members are kept.
                            ' Rejected ones are dropped without notice and do not count toward the
                            ' result.
                            If MyException.IsValidDocument Then
                                mvarQueryExceptions.Add(MyException)
                            End If
                        End If
                    End If

                Next
            End If
            ' True only when at least one member passed validation. For example, two
            ' QueryAxisMember elements with one rejected leave a collection of one, and the
            ' property returns True.
            Return (mvarQueryExceptions.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns the field itself. The rebuilds and clears in this class act on it in place through
    ''' Clear and Add, so a reference held by a caller sees them.
    ''' </summary>
    Public ReadOnly Property QueryExceptions() As QueryExceptions Implements IQueryTableStyle.QueryExceptions
        Get
            Return mvarQueryExceptions
        End Get
    End Property

#End Region

#Region "IQueryDisplayMode"

    Public Function GetParameterMdx() As String Implements IQueryTableStyle.GetParameterMdx
        Return ""
    End Function

    Public Sub SetParametersMdx(ByVal MyMdx As String) Implements IQueryTableStyle.SetParametersMdx

    End Sub

#End Region

#Region "IQueryTableDisplayMode"

    ''' <summary>
    ''' Uses the same first-attribute rule as the results mode, with DimensionInRows as the default.
    ''' The comparison uses NameOf, so the stored text must be the literal member name.
    ''' </summary>
    Public Property QueryDisplayMode() As QueryContext.DisplayModeEnum Implements IQueryDisplayMode.QueryDisplayMode
        Get
            If mvarItemTableDisplayMode Is Nothing Then Return DisplayModeEnum.[DimensionInRows]
            If mvarItemTableDisplayMode.Attributes.Count <= 0 Then Return DisplayModeEnum.[DimensionInRows]
            If Not mvarItemTableDisplayMode.Attributes(0).Name = "value" Then Return DisplayModeEnum.DimensionInRows
            If mvarItemTableDisplayMode.Attributes(0).Value Is Nothing Then Return DisplayModeEnum.DimensionInRows
            If mvarItemTableDisplayMode.Attributes(0).Value.Trim = "" Then Return DisplayModeEnum.DimensionInRows
            Dim MyType As String = mvarItemTableDisplayMode.Attributes(0).Value
            If MyType = NameOf(DisplayModeEnum.[MeasureInRows]) Then Return DisplayModeEnum.[MeasureInRows]
            If MyType = NameOf(DisplayModeEnum.[DimensionInRows]) Then Return DisplayModeEnum.[DimensionInRows]
            If MyType = NameOf(DisplayModeEnum.GridWithCascadingCaptions) Then Return DisplayModeEnum.GridWithCascadingCaptions
            ' A stored "Unknown" deliberately reads as DimensionInRows, the same as any
            ' unrecognised or blank text.
            If MyType = NameOf(DisplayModeEnum.[Unknown]) Then Return DisplayModeEnum.[DimensionInRows]
            Return DisplayModeEnum.[DimensionInRows]
        End Get
        Set
            ' The element must already exist. Each assignment saves the whole document. The file
            ' keeps the names the getter reads: Mono's ToString may give any name of a value.
            Dim MyName As String = Value.ToString
            ' Values other than the three checked here keep the Value.ToString text. For example,
            ' assigning Unknown stores "Unknown", which the getter then reads back as
            ' DimensionInRows.
            If Value = DisplayModeEnum.[MeasureInRows] Then MyName = NameOf(DisplayModeEnum.[MeasureInRows])
            If Value = DisplayModeEnum.[DimensionInRows] Then MyName = NameOf(DisplayModeEnum.[DimensionInRows])
            If Value = DisplayModeEnum.GridWithCascadingCaptions Then MyName = NameOf(DisplayModeEnum.GridWithCascadingCaptions)
            mvarItemTableDisplayMode.SetAttribute("value", MyName)
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property
#End Region

#Region "IQueryStaticReportPanelStyle"

    ''' <summary>
    ''' Only the names Unknown, Table and Graph2D are recognised, each compared through NameOf. Any
    ''' other text, or a missing element, attribute or value, reads as Unknown.
    ''' </summary>
    Public Property QueryStaticReportType As QueryPanelTypeEnum Implements IQueryStaticReportPanelStyle.QueryStaticReportType
        Get
            If mvarItemPanelType Is Nothing Then Return QueryPanelTypeEnum.Unknown
            If mvarItemPanelType.Attributes.Count <= 0 Then Return QueryPanelTypeEnum.Unknown
            If Not mvarItemPanelType.Attributes(0).Name = "value" Then Return QueryPanelTypeEnum.Unknown
            If mvarItemPanelType.Attributes(0).Value Is Nothing Then Return QueryPanelTypeEnum.Unknown
            If mvarItemPanelType.Attributes(0).Value.Trim = "" Then Return QueryPanelTypeEnum.Unknown
            Dim MyType As String = mvarItemPanelType.Attributes(0).Value
            If MyType = NameOf(QueryPanelTypeEnum.Unknown) Then Return QueryPanelTypeEnum.Unknown
            If MyType = NameOf(QueryPanelTypeEnum.Table) Then Return QueryPanelTypeEnum.Table
            If MyType = NameOf(QueryPanelTypeEnum.Graph2D) Then Return QueryPanelTypeEnum.Graph2D
            Return QueryPanelTypeEnum.Unknown
        End Get
        Set
            ' The element must already exist. Each assignment saves the whole document. The file
            ' keeps the first names, which the getter reads.
            mvarItemPanelType.SetAttribute("value", DeclaredName(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

#End Region

#Region "IQueryStaticReportGraphStyle"

    ''' <summary>
    ''' A plain in-memory flag that is not written to the document. It only decides whether save
    ''' requests from the graph-setting object write the file.
    ''' </summary>
    Public Property SaveCPGraph2DSetting As Boolean
        Get
            Return mvarSaveCPGraph2DSetting
        End Get
        Set(ByVal Value As Boolean)
            mvarSaveCPGraph2DSetting = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs whenever the wrapped CPGraph2DSetting raises OnSaveDocument. Because of the Handles
    ''' clause, the handler is attached whenever the WithEvents field is assigned in the
    ''' CPGraph2DSetting getter. With the flag off, graph changes stay in memory until another
    ''' setter here saves the document.
    ''' </summary>
    Private Sub mvarCPGraph2DSetting_OnSaveDocument() Handles mvarCPGraph2DSetting.OnSaveDocument
        If (SaveCPGraph2DSetting) Then Me.QueryStaticReport.SaveDocument()
    End Sub

    ''' <summary>
    ''' On first access, an element named after the CPGraph2DSetting type is appended to the root
    ''' without saving, so it reaches the file with the next save. The wrapper is built once and
    ''' cached, so later reads return the same object bound to that element.
    ''' </summary>
    Public ReadOnly Property CPGraph2DSetting() As CPGraph2DSetting Implements IQueryGraphStyle.CPGraph2DSetting
        Get
            If mvarItemCPGraph2DSetting Is Nothing Then
                mvarItemCPGraph2DSetting = QueryStaticReport.QueryDocument.CreateElement(GetType(CPGraph2DSetting).Name)
                mvarItemRoot.AppendChild(mvarItemCPGraph2DSetting)
            End If
            If mvarCPGraph2DSetting Is Nothing Then mvarCPGraph2DSetting = New CPGraph2DSetting(mvarItemCPGraph2DSetting)
            Return mvarCPGraph2DSetting
        End Get
    End Property

    ''' <summary>
    ''' Returns 2 when the graph-type element, its first attribute named "value", or that value is
    ''' missing or blank.
    ''' </summary>
    Public Property QueryGraph2DType() As Integer Implements IQueryGraphStyle.QueryGraph2DType
        Get
            If mvarItemGraphType Is Nothing Then Return 2
            If mvarItemGraphType.Attributes.Count <= 0 Then Return 2
            If Not mvarItemGraphType.Attributes(0).Name = "value" Then Return 2
            If mvarItemGraphType.Attributes(0).Value Is Nothing Then Return 2
            If mvarItemGraphType.Attributes(0).Value.Trim = "" Then Return 2
            Try
                ' CInt rounds fractional text to the nearest even integer, so "3.5" gives 4 and
                ' "2.5" gives 2. Text such as "abc" raises, and the exception is caught below so
                ' the getter returns 2.
                Return CInt(mvarItemGraphType.Attributes(0).Value)
            Catch ex As Exception
                Return 2
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' The element must already exist. The integer is written as text and the whole
            ' document is saved on every assignment.
            mvarItemGraphType.SetAttribute("value", Value.ToString)
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

#End Region

End Class
