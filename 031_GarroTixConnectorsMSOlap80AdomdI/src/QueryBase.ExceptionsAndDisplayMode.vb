' Keeps a query's table styling in an XML document: the empty-area style, per-measure exception
' styles with their max/min thresholds, the parameter MDX and the table display mode. Each member
' reads or edits nodes held in shared fields (mvarItemRoot, mvarItemQueryExceptionsStyle,
' mvarItemQueryParameters, mvarItemTableDisplayMode) and most setters write the whole
' mvarQueryDocument to mvarItemFile at once. Exceptions flow one way on write: AddExceptionMember
' picks SetExceptionMember for an existing entry or CreateExceptionElement for a new one. They
' flow back on read only when IsExceptionDefined is evaluated, which rebuilds the
' mvarQueryExceptions collection. So read IsExceptionDefined after any change and before using
' QueryExceptions.
Imports Microsoft.VisualBasic
Imports System
Imports Garrotix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Utility
Imports System.Xml
Imports System.Drawing


Partial Public Class QueryBase
    Inherits BaseObject
    Implements IQueryStatistics, IQueryTableStyle, IQueryDisplayMode, IQueryGraphStyle

#Region "Protected members"

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The getter returns the text of the first child only when that child is a CDATA section; a
    ''' missing element, no children or another node type all give an empty string.
    ''' </summary>
    Public Property QueryTableEmptyAreaStyle() As String Implements IQueryTableStyle.QueryTableEmptyAreaStyle
        Get
            Dim val As String = ""
            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then
                Return val
            Else
                If mvarItemQueryTableEmptyAreaStyle.ChildNodes Is Nothing Then
                    Return val
                ElseIf mvarItemQueryTableEmptyAreaStyle.ChildNodes.Count <= 0 Then
                    Return val
                Else
                    ' The full type name must match exactly, so a plain text node holding the same
                    ' style is not read and the getter returns an empty string.
                    If mvarItemQueryTableEmptyAreaStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim CData As XmlCDataSection = CType(mvarItemQueryTableEmptyAreaStyle.ChildNodes(0), XmlCDataSection)
                        val = CData.Value
                    End If
                    ' Only the returned copy is trimmed; the stored CDATA keeps any surrounding
                    ' whitespace the setter wrote.
                    Return val.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then
                ' The EmptyArea element is created under the root the first time a style is
                ' set.
                mvarItemQueryTableEmptyAreaStyle = mvarQueryDocument.CreateElement("EmptyArea")
                mvarItemRoot.AppendChild(mvarItemQueryTableEmptyAreaStyle)
                Dim CData As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableEmptyAreaStyle.AppendChild(CData)
                ' Every assignment saves the whole document to mvarItemFile at once, so setting
                ' this property in a loop rewrites the file each time.
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableEmptyAreaStyle.ChildNodes Is Nothing Or mvarItemQueryTableEmptyAreaStyle.ChildNodes.Count <= 0 Then
                    Dim CData As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableEmptyAreaStyle.AppendChild(CData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    'Value of the current style of the query
                    If mvarItemQueryTableEmptyAreaStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        ' When the first child is not a CDATA section the setter neither changes
                        ' the node nor saves, so the assignment has no effect.
                        Dim CData As XmlCDataSection = CType(mvarItemQueryTableEmptyAreaStyle.ChildNodes(0), XmlCDataSection)
                        CData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clears both the stored exception entries and the in-memory collection, so the two stay in
    ''' step; with no exceptions element at all it returns without saving.
    ''' </summary>
    Public Sub RemoveExceptions(Optional ByVal mySave As Boolean = True) Implements IQueryTableStyle.RemoveExceptions
        If mvarItemQueryExceptionsStyle Is Nothing Then
            Exit Sub
        End If
        If mvarItemQueryExceptionsStyle.ChildNodes Is Nothing = False Then
            If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then
                ' XmlElement.RemoveAll drops the element's children and attributes but leaves the
                ' element under the root, so later AddExceptionMember calls can still append to
                ' it.
                mvarItemQueryExceptionsStyle.RemoveAll()
            End If
        End If
        If Not (mvarQueryExceptions Is Nothing) Then
            If mvarQueryExceptions.Count > 0 Then
                mvarQueryExceptions.Clear()
            End If
        End If
        ' Saving defaults to True here, while AddExceptionMember defaults to False; pass False to
        ' clear and then re-add several members before a single save.
        If mySave Then
            QueryDocument.Save(mvarItemFile)
        End If
    End Sub

    ''' <summary>
    ''' Writes one measure's exception into the QueryExceptionsStyles element: an existing entry
    ''' with the same MemberUniqueName is updated in place, otherwise a new entry is built. The
    ''' in-memory QueryExceptions collection is not refilled here; it catches up the next time
    ''' IsExceptionDefined is read.
    ''' </summary>
    Public Sub AddExceptionMember(ByVal MyMember As QueryContext.QueryMeasure, ByVal MyMaxStyle As String, ByVal MyMinStyle As String, Optional ByVal MyReCreate As Boolean = False, Optional ByVal mySave As Boolean = False, Optional ByVal UzmiM As String = "") Implements IQueryTableStyle.AddExceptionMember
        Dim node As System.Xml.XmlNode
        Dim nodeList As System.Xml.XmlNodeList
        If mvarQueryDocument Is Nothing Then
            Exit Sub
        End If
        If mvarItemQueryExceptionsStyle Is Nothing = True Then
            Exit Sub
        End If
        ' The guard accepts only the QueryExceptionsStyles element, the same name
        ' IsExceptionDefined checks, so entries are never appended under another node.
        If mvarItemQueryExceptionsStyle.Name.Equals("QueryExceptionsStyles") = False Then
            Exit Sub
        End If
        ' MyReCreate wipes both the in-memory collection and every stored entry before this
        ' measure is written, also when the measure has no exception.
        If MyReCreate Then 'sve instance su zaobrisane jel se recreira
            If mvarQueryExceptions Is Nothing = False Then
                If mvarQueryExceptions.Count > 0 Then
                    mvarQueryExceptions.Clear()
                End If
            End If

            If mvarItemQueryExceptionsStyle.ChildNodes Is Nothing = False Then
                If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then
                    mvarItemQueryExceptionsStyle.RemoveAll()
                End If
            End If
        End If
        ' This exit also skips the save at the end, so a recreate that has just cleared the stored
        ' entries stays unsaved when the measure has no exception, even with mySave True.
        If MyMember.IsExceptionDefined = False Then
            Exit Sub
        End If
        ' XPathStringLiteral quotes the measure name, so names holding apostrophes still form a
        ' valid query. CDATA content counts as element text in XPath, so the comparison sees the
        ' stored name.
        nodeList = mvarQueryDocument.SelectNodes(String.Format("//QueryEditor/QueryExceptionsStyles/QueryAxisMember[MemberUniqueName = {0}]", XPathStringLiteral(MyMember.MeasureName)))
        If nodeList.Count > 0 Then 'ima update
            ' Existing entries get the styles exactly as passed; the colour rewrite below runs
            ' only when a new entry is created.
            For Each node In nodeList
                SetExceptionMember(node, MyMember, MyMaxStyle, MyMinStyle)
            Next
        Else
            ' When either style is empty, the back-colour segment of each style is rebuilt from
            ' the measure's own colours. An empty or missing style splits into one empty segment,
            ' so it comes out unchanged.
            If String.IsNullOrEmpty(MyMaxStyle) Or String.IsNullOrEmpty(MyMinStyle) Then
                Dim tempStyleMax As String = ""
                Dim tempStyleMin As String = ""
                Dim strMaxTemp As String = ""
                Dim strMinTemp As String = ""
                ' Color.ToString gives "Color [A=255, R=255, G=0, B=0]" for a colour made from
                ' ARGB values. The replacements below turn it into "BackColor: 255, 0, 0".
                strMaxTemp = MyMember.MaximumBackColor.ToString
                strMinTemp = MyMember.MinimumBackColor.ToString

                strMaxTemp = Replace(strMaxTemp, "Color [", "")
                strMinTemp = Replace(strMinTemp, "Color [", "")
                strMaxTemp = Replace(strMaxTemp, "]", "")
                strMinTemp = Replace(strMinTemp, "]", "")
                ' Only a fully opaque alpha is replaced by the prefix. A named colour such as
                ' Color.Red prints as "Color [Red]" and ends up as just "Red", with no BackColor
                ' prefix.
                strMaxTemp = Replace(strMaxTemp, "A=255,", "BackColor:")
                strMinTemp = Replace(strMinTemp, "A=255,", "BackColor:")
                strMaxTemp = Replace(strMaxTemp, "R=", "")
                strMinTemp = Replace(strMinTemp, "R=", "")
                strMaxTemp = Replace(strMaxTemp, "G=", "")
                strMinTemp = Replace(strMinTemp, "G=", "")
                strMaxTemp = Replace(strMaxTemp, "B=", "")
                strMinTemp = Replace(strMinTemp, "B=", "")

                ' Styles are ';'-separated segments. The second segment (index 1), when present,
                ' holds the back colour and is overwritten with the measure's colour; all other
                ' segments are kept.
                Dim sArray() As String = Split(MyMaxStyle, ";")
                Dim sArray2() As String = Split(MyMinStyle, ";")
                ' A style with no ';' has a single segment, so its text is kept as is and no
                ' colour is put in.
                If sArray.Length > 1 Then
                    sArray(1) = strMaxTemp
                End If
                If sArray2.Length > 1 Then
                    sArray2(1) = strMinTemp
                End If
                Try
                    ' The loop runs over the max style's segments and indexes the min style with
                    ' the same i. Min segments past that count are dropped. If the min style has
                    ' fewer segments, the index throws and the empty Catch keeps both styles as
                    ' passed.
                    For i As Integer = 0 To sArray.Length - 1
                        tempStyleMax = tempStyleMax + sArray(i)
                        tempStyleMin = tempStyleMin + sArray2(i)
                        ' ';' goes between segments only, so "a;b;c" rebuilds as "a;" + new colour
                        ' + ";c" with no trailing separator.
                        If i < sArray.Length - 1 Then
                            tempStyleMax = tempStyleMax + ";"
                            tempStyleMin = tempStyleMin + ";"
                        End If
                    Next
                    MyMaxStyle = tempStyleMax
                    MyMinStyle = tempStyleMin
                Catch ex As Exception
                End Try
            ElseIf UzmiM = "Uzmi" Then
                Dim tempStyleMax As String = ""
                Dim tempStyleMin As String = ""
                Dim strMaxTemp As String = ""
                Dim strMinTemp As String = ""
                strMaxTemp = MyMember.MaximumBackColor.ToString
                strMinTemp = MyMember.MinimumBackColor.ToString

                strMaxTemp = Replace(strMaxTemp, "Color [", "")
                strMinTemp = Replace(strMinTemp, "Color [", "")
                strMaxTemp = Replace(strMaxTemp, "]", "")
                strMinTemp = Replace(strMinTemp, "]", "")
                strMaxTemp = Replace(strMaxTemp, "A=255,", "BackColor:")
                strMinTemp = Replace(strMinTemp, "A=255,", "BackColor:")
                strMaxTemp = Replace(strMaxTemp, "R=", "")
                strMinTemp = Replace(strMinTemp, "R=", "")
                strMaxTemp = Replace(strMaxTemp, "G=", "")
                strMinTemp = Replace(strMinTemp, "G=", "")
                strMaxTemp = Replace(strMaxTemp, "B=", "")
                strMinTemp = Replace(strMinTemp, "B=", "")

                Dim sArray() As String = Split(MyMaxStyle, ";")
                Dim sArray2() As String = Split(MyMinStyle, ";")
                If sArray.Length > 1 Then
                    sArray(1) = strMaxTemp
                End If
                If sArray2.Length > 1 Then
                    sArray2(1) = strMinTemp
                End If

                Try
                    For i As Integer = 0 To sArray.Length - 1
                        tempStyleMax = tempStyleMax + sArray(i)
                        tempStyleMin = tempStyleMin + sArray2(i)
                        If i < sArray.Length - 1 Then
                            tempStyleMax = tempStyleMax + ";"
                            tempStyleMin = tempStyleMin + ";"
                        End If
                    Next
                    MyMaxStyle = tempStyleMax
                    MyMinStyle = tempStyleMin
                Catch ex As Exception
                End Try
            End If
            ' Reached for both branches above and for non-empty styles without "Uzmi", so a new
            ' entry is always appended when no stored entry matched.
            CreateExceptionElement(MyMember, MyMaxStyle, MyMinStyle)
        End If
        ' This save covers updates, new entries and a recreate's clearing together, and only runs
        ' when the caller asks for it.
        If mySave Then
            QueryDocument.Save(mvarItemFile)
        End If
    End Sub

    ' An XPath string literal for a value that may hold quotes (an exception, measure or user name).
    Friend Shared Function XPathStringLiteral(ByVal value As String) As String
        If value Is Nothing Then
            Return "''"
        End If
        ' Without an apostrophe the value is wrapped in single quotes, so O'Brien takes the next
        ' branch while Smith becomes 'Smith'.
        If value.IndexOf("'"c) < 0 Then
            Return "'" & value & "'"
        End If
        ' A value with apostrophes but no double quotes is wrapped in double quotes, giving
        ' "O'Brien".
        If value.IndexOf(""""c) < 0 Then
            Return """" & value & """"
        End If
        ' With both kinds of quote the value is cut at each apostrophe and rejoined with concat:
        ' a'b"c becomes concat('a',"'",'b"c').
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function

    ''' <summary>
    ''' Overwrites the first child of each of the seven named sub-elements of an existing
    ''' QueryAxisMember. It expects every one of them to exist and to have a child, as
    ''' CreateExceptionElement builds them, and it neither saves nor touches the in-memory
    ''' collection.
    ''' </summary>
    Public Sub SetExceptionMember(ByVal node As System.Xml.XmlNode, ByVal measure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure, ByVal styleMax As String, ByVal styleMin As String)
        node("MemberUniqueName").ChildNodes(0).Value = measure.MeasureName
        node("MemberCaption").ChildNodes(0).Value = measure.MeasureCaption
        node("QueryExceptionMaxStyle").ChildNodes(0).Value = styleMax
        node("QueryExceptionMinStyle").ChildNodes(0).Value = styleMin
        node("QueryExceptionMaxValue").ChildNodes(0).Value = XmlConvert.ToString(measure.MaximumValue)
        node("QueryExceptionMinValue").ChildNodes(0).Value = XmlConvert.ToString(measure.MinimumValue)
        node("QueryExceptionEmptyCells").ChildNodes(0).Value = XmlConvert.ToString(measure.ExcludeEmptyCells)
    End Sub

    ''' <summary>
    ''' Builds a QueryAxisMember with seven CDATA-holding children: name, caption, both styles, both
    ''' thresholds and the empty-cells flag. The reader matches children by name, so their order is
    ''' not needed for reading, but SetExceptionMember relies on each child being present.
    ''' </summary>
    Public Sub CreateExceptionElement(ByVal measure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure, ByVal styleMax As String, ByVal styleMin As String)
        Dim item As System.Xml.XmlElement = mvarQueryDocument.CreateElement("QueryAxisMember")
        Dim subElement As System.Xml.XmlElement = mvarQueryDocument.CreateElement("MemberUniqueName")
        Dim data As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(measure.MeasureName)
        subElement.AppendChild(data)
        item.AppendChild(subElement)

        subElement = mvarQueryDocument.CreateElement("MemberCaption")
        data = mvarQueryDocument.CreateCDataSection(measure.MeasureCaption)
        subElement.AppendChild(data)
        item.AppendChild(subElement)

        subElement = mvarQueryDocument.CreateElement("QueryExceptionMaxStyle")
        data = mvarQueryDocument.CreateCDataSection(styleMax)
        subElement.AppendChild(data)
        item.AppendChild(subElement)

        subElement = mvarQueryDocument.CreateElement("QueryExceptionMinStyle")
        data = mvarQueryDocument.CreateCDataSection(styleMin)
        subElement.AppendChild(data)
        item.AppendChild(subElement)

        subElement = mvarQueryDocument.CreateElement("QueryExceptionMaxValue")
        data = mvarQueryDocument.CreateCDataSection(XmlConvert.ToString(measure.MaximumValue))
        subElement.AppendChild(data)
        item.AppendChild(subElement)

        subElement = mvarQueryDocument.CreateElement("QueryExceptionMinValue")
        data = mvarQueryDocument.CreateCDataSection(XmlConvert.ToString(measure.MinimumValue))
        subElement.AppendChild(data)
        item.AppendChild(subElement)

        subElement = mvarQueryDocument.CreateElement("QueryExceptionEmptyCells")
        data = mvarQueryDocument.CreateCDataSection(XmlConvert.ToString(measure.ExcludeEmptyCells))
        subElement.AppendChild(data)
        item.AppendChild(subElement)

        ' The entry is appended under the exceptions element and not saved here;
        ' AddExceptionMember saves when mySave is True.
        mvarItemQueryExceptionsStyle.AppendChild(item)
    End Sub

    ''' <summary>
    ''' Returns the collection as last rebuilt by IsExceptionDefined; reading this property alone
    ''' does not reload it from the XML.
    ''' </summary>
    Public ReadOnly Property QueryExceptions() As QueryExceptions Implements IQueryTableStyle.QueryExceptions
        Get
            Return mvarQueryExceptions
        End Get
    End Property

    ''' <summary>
    ''' Reading this property rebuilds mvarQueryExceptions from the stored QueryAxisMember entries
    ''' and returns whether at least one valid entry was loaded. Because of that side effect it must
    ''' be read after exceptions change and before QueryExceptions is used.
    ''' </summary>
    Public ReadOnly Property IsExceptionDefined() As Boolean Implements IQueryTableStyle.IsExceptionDefined
        Get
            If mvarItemQueryExceptionsStyle Is Nothing Then
                Return False
            End If
            ' The same element-name guard as AddExceptionMember, so an element with another name
            ' never counts as holding exceptions.
            If mvarItemQueryExceptionsStyle.Name.Equals("QueryExceptionsStyles") = False Then
                Return False
            End If
            If mvarItemQueryExceptionsStyle.ChildNodes Is Nothing = True Then
                Return False
            Else
                If mvarItemQueryExceptionsStyle.ChildNodes.Count = 0 Then
                    Return False
                End If
            End If
            ' The collection is emptied before parsing, so entries are never added twice across
            ' repeated reads.
            If mvarQueryExceptions.Count > 0 Then
                mvarQueryExceptions.Clear()
            End If
            Try
                If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then
                    Dim item As System.Xml.XmlElement
                    Dim subElement As System.Xml.XmlElement
                    Dim CData As System.Xml.XmlCDataSection
                    ' Children that are not named QueryAxisMember or have no children are skipped
                    ' without creating an exception.
                    For Each item In mvarItemQueryExceptionsStyle.ChildNodes
                        Dim exception As QueryException
                        If item.Name.Equals("QueryAxisMember") = True Then
                            If item.ChildNodes.Count > 0 Then
                                exception = New QueryException
                                For Each subElement In item.ChildNodes
                                    Select Case subElement.Name
                                        Case "MemberUniqueName"
                                            If subElement.ChildNodes Is Nothing = True Then
                                                exception.ItemUniqueName = ""
                                            Else
                                                If subElement.ChildNodes.Count <= 0 Then
                                                    exception.ItemUniqueName = ""
                                                Else
                                                    ' Only a CDATA first child is read; any other node
                                                    ' type leaves the property at the value the new
                                                    ' QueryException started with.
                                                    If subElement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                        CData = CType(subElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                        exception.ItemUniqueName = CData.Value
                                                    End If
                                                End If
                                            End If
                                        Case "MemberCaption"
                                            If subElement.ChildNodes Is Nothing = True Then
                                                exception.ItemName = ""
                                            Else
                                                If subElement.ChildNodes.Count <= 0 Then
                                                    exception.ItemName = ""
                                                Else
                                                    If subElement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                        CData = CType(subElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                        exception.ItemName = CData.Value
                                                    End If
                                                End If
                                            End If
                                        Case "QueryExceptionMaxStyle"
                                            If subElement.ChildNodes Is Nothing = True Then
                                                exception.MaxStyle = ""
                                            Else
                                                If subElement.ChildNodes.Count <= 0 Then
                                                    exception.MaxStyle = ""
                                                Else
                                                    If subElement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                        CData = CType(subElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                        exception.MaxStyle = CData.Value
                                                    End If
                                                End If
                                            End If
                                        Case "QueryExceptionMinStyle"
                                            If subElement.ChildNodes Is Nothing = True Then
                                                exception.MinStyle = ""
                                            Else
                                                If subElement.ChildNodes.Count <= 0 Then
                                                    exception.MinStyle = ""
                                                Else
                                                    If subElement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                        CData = CType(subElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                        exception.MinStyle = CData.Value
                                                    End If
                                                End If
                                            End If
                                        Case "QueryExceptionMaxValue"
                                            If subElement.ChildNodes Is Nothing = True Then
                                                exception.IsMaxValueNull = True
                                            Else
                                                If subElement.ChildNodes.Count <= 0 Then
                                                    exception.IsMaxValueNull = True
                                                Else
                                                    If subElement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                        CData = CType(subElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                        If IsNumeric(CData.Value) = True Then
                                                            exception.MaxValue = XmlConvert.ToDouble(CData.Value)
                                                        Else
                                                            exception.IsMaxValueNull = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Case "QueryExceptionMinValue"
                                            If subElement.ChildNodes Is Nothing = True Then
                                                exception.IsMinValueNull = True
                                            Else
                                                If subElement.ChildNodes.Count <= 0 Then
                                                    exception.IsMinValueNull = True
                                                Else
                                                    If subElement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                        CData = CType(subElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                        If IsNumeric(CData.Value) = True Then
                                                            exception.MinValue = XmlConvert.ToDouble(CData.Value)
                                                        Else
                                                            exception.IsMinValueNull = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Case "QueryExceptionEmptyCells"
                                            If subElement.ChildNodes Is Nothing = True Then
                                                ' A missing, empty or unparsable empty-cells flag
                                                ' defaults to True, so older entries without this
                                                ' child still exclude empty cells.
                                                exception.ExcludeEmptyCells = True
                                            Else
                                                If subElement.ChildNodes.Count <= 0 Then
                                                    exception.ExcludeEmptyCells = True
                                                Else
                                                    If subElement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                        CData = CType(subElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                        ' XmlConvert.ToBoolean accepts "true", "false", "1"
                                                        ' and "0"; anything else throws and falls back to
                                                        ' True.
                                                        Try
                                                            exception.ExcludeEmptyCells = XmlConvert.ToBoolean(CData.Value)
                                                        Catch ex As Exception
                                                            exception.ExcludeEmptyCells = True
                                                        End Try

                                                    End If
                                                End If
                                            End If
                                    End Select
                                Next
                                ' Only entries that IsValidDocument accepts are added; the rest
                                ' are dropped quietly.
                                If exception.IsValidDocument = True Then
                                    mvarQueryExceptions.Add(exception)
                                End If
                            End If
                        End If

                    Next
                End If
            Catch ex As Exception
                ' The error is passed to Ostalo.E and reading stops, but entries added before the
                ' failure stay in the collection and count in the result below.
                Ostalo.E(ex)
            End Try
            ' The result reflects the rebuilt collection, so a non-empty element whose entries are
            ' all skipped or rejected still returns False.
            Return (mvarQueryExceptions.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns the parameters element's raw inner markup, not a CDATA value, or an empty string
    ''' when the element is missing or has no children.
    ''' </summary>
    Public Function GetParameterMdx() As String Implements IQueryTableStyle.GetParameterMdx
        Dim val As String = ""
        If mvarItemQueryParameters Is Nothing Then
            Return val
        Else
            If mvarItemQueryParameters.ChildNodes Is Nothing Then
                Return val
            ElseIf mvarItemQueryParameters.ChildNodes.Count = 0 Then
                Return val
            Else
                ' InnerXml keeps child tags and escaping, so the result can be passed back to
                ' SetParametersMdx unchanged.
                Return mvarItemQueryParameters.InnerXml
            End If
        End If
    End Function

    ''' <summary>
    ''' Replaces the parameters element's content with MyMdx, drops the cached parameter collection
    ''' and saves. A missing parameters element makes this a no-op.
    ''' </summary>
    Public Sub SetParametersMdx(ByVal MyMdx As String) Implements IQueryTableStyle.SetParametersMdx
        If mvarItemQueryParameters Is Nothing Then
            Exit Sub
        Else
            Try
                ' MyMdx is parsed as an XML fragment. Markup that is not well formed throws here,
                ' and the empty Catch then skips the clearing, the save and the reload.
                mvarItemQueryParameters.InnerXml = MyMdx
                If Not (mvarQueryParameters Is Nothing) Then
                    mvarQueryParameters.Clear()
                End If
                QueryDocument.Save(mvarItemFile)
                ' The local c is not used afterwards; the line only runs the QueryParameters
                ' getter right after the cache was cleared and the file saved.
                Dim c As QueryParameters = Me.QueryParameters
            Catch ex As Exception
            End Try

        End If
    End Sub

    ''' <summary>
    ''' The mode is stored as the "value" attribute of the TableDisplayMode element. The getter
    ''' falls back to Dynamic whenever the element, the attribute or its text is missing.
    ''' </summary>
    Public Property QueryDisplayMode() As QueryContext.DisplayModeEnum Implements IQueryDisplayMode.QueryDisplayMode
        Get
            If mvarItemTableDisplayMode Is Nothing Then
                Return DisplayModeEnum.Dynamic
            End If
            If mvarItemTableDisplayMode.Attributes.Count <= 0 Then
                Return DisplayModeEnum.Dynamic
            End If
            ' Only the first attribute is examined, so "value" must be the element's first
            ' attribute; otherwise the mode reads as Dynamic.
            If mvarItemTableDisplayMode.Attributes(0).Name <> "value" Then
                Return DisplayModeEnum.Dynamic
            End If
            If mvarItemTableDisplayMode.Attributes(0).Value Is Nothing Then
                Return DisplayModeEnum.Dynamic
            End If
            If mvarItemTableDisplayMode.Attributes(0).Value.Trim = "" Then
                Return DisplayModeEnum.Dynamic
            End If
            ' Static and Transpose are matched by their designer names but Dynamic by its written
            ' name. Since the setter stores designer names, a stored Dynamic can fall through to
            ' Case Else, which also returns Dynamic.
            Select Case mvarItemTableDisplayMode.Attributes(0).Value
                Case DisplayModeNames.DesignerName(DisplayModeEnum.Static)
                    Return DisplayModeEnum.Static
                Case DisplayModeNames.WrittenName(DisplayModeEnum.Dynamic)
                    Return DisplayModeEnum.Dynamic
                Case DisplayModeNames.DesignerName(DisplayModeEnum.Transpose)
                    Return DisplayModeEnum.Transpose
                ' The plain enum name of Undefined is mapped to Static rather than Undefined, so
                ' the getter never returns Undefined.
                Case [Enum].GetName(GetType(DisplayModeEnum), DisplayModeEnum.Undefined)
                    'This should not happen, the value is treated as Static
                    Return DisplayModeEnum.Static
                Case Else
                    Return DisplayModeEnum.Dynamic
            End Select
        End Get
        Set(ByVal Value As QueryContext.DisplayModeEnum)
            ' The element is created under the root on first use and then reused, so only one
            ' TableDisplayMode element exists per document.
            If mvarItemTableDisplayMode Is Nothing Then
                mvarItemTableDisplayMode = QueryDocument.CreateElement("TableDisplayMode")
                mvarItemRoot.AppendChild(mvarItemTableDisplayMode)
            End If
            ' SetAttribute replaces an existing "value" attribute in place, keeping its position,
            ' so the getter's first-attribute check still finds it; the save then writes the whole
            ' document.
            mvarItemTableDisplayMode.SetAttribute("value", DisplayModeNames.DesignerName(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ' Styles and colors displayed in the graphs
    Protected WithEvents mvarCPGraph2DSetting As CPGraph2DSetting    'Style of the graph of the query

#End Region

End Class
