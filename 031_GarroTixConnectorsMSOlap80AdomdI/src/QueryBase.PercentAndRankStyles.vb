' Exposes a query's table, percent and rank style strings, each kept as the text of one CDATA
' section inside its own child element of a shared XML query document. Every getter looks only at
' the first child of its cached element. It returns an empty string when the element, its children
' or a CDATA first child is missing, and the trimmed CDATA text otherwise. Every setter creates
' the element under the root on first use, appends or overwrites the CDATA child, and then saves
' the whole document to the item file, so each assignment is written to disk at once. The cached
' element fields, the document and the root are shared with the rest of the partial class.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports Garrotix.Orion.Core

''' <summary>
''' This part of the class contains all the properties
''' </summary>
Partial Public Class QueryBase
    Inherits BaseObject
    Implements IQueryStatistics
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryGraphStyle
    Implements IQueryCustomStyle, IQueryPercentStyle

#Region "Variables declaration"
    'the defenition document

#End Region

#Region " Class Properties "


    ''' <summary>
    ''' Read from and written to the CDATA child of its element; reading never creates it.
    ''' </summary>
    Public Property QueryDifferenceRightStyle As String Implements IQueryCustomStyle.QueryDifferenceRightStyle, IQueryTableStyle.QueryDifferenceRightStyle
        Get
            ' An empty string is the default for a style with no stored value, so callers cannot
            ' tell a missing element from one that holds only spaces.
            Dim strRet As String = ""
            If mvarItemQueryDifferenceRightStyle Is Nothing Then
                Return strRet
            End If
            ' An element that exists but has no content, such as an empty
            ' QueryDifferenceRightStyle tag, returns an empty string at one of these guards
            ' instead of failing on ChildNodes.Item(0).
            If mvarItemQueryDifferenceRightStyle.ChildNodes Is Nothing Then
                Return strRet
            End If
            If mvarItemQueryDifferenceRightStyle.ChildNodes.Count <= 0 Then
                Return strRet
            End If
            Dim objItem As System.Xml.XmlCDataSection
            ' The check compares the exact full type name, so only a CDATA first child counts. If
            ' the first child is plain text or a comment, the result stays empty even when a CDATA
            ' section follows it.
            If mvarItemQueryDifferenceRightStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                objItem = DirectCast(mvarItemQueryDifferenceRightStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
                strRet = objItem.Value
            End If
            ' Only the getter trims; the setter stores the value as given. For example, setting "
            ' red  " writes that text with its spaces into the CDATA, while reading it back gives
            ' "red".
            Return strRet.Trim
        End Get
        Set(ByVal Value As String)
            ' On the first assignment, the element is built from the document, attached as the
            ' root's last child, and cached in the field so that later gets and sets reuse it
            ' without a lookup.
            If mvarItemQueryDifferenceRightStyle Is Nothing Then
                mvarItemQueryDifferenceRightStyle = mvarQueryDocument.CreateElement("QueryDifferenceRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightStyle)

                ' Because the value goes into a CDATA section, characters such as < and & are kept
                ' literally rather than being escaped as entities.
                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryDifferenceRightStyle.AppendChild(newCData)

                ' The whole document is written to the item file after each change, so setting
                ' several styles in a row costs one file write per assignment.
                QueryDocument.Save(mvarItemFile)
            Else
                ' The element already exists but is empty, for example an empty tag loaded from
                ' the file. A CDATA section is appended to it, and no second element is created.
                If mvarItemQueryDifferenceRightStyle.ChildNodes Is Nothing Or mvarItemQueryDifferenceRightStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryDifferenceRightStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    ' Only a CDATA first child is overwritten in place. If the first child is some
                    ' other node, the value is not stored and the file is not saved, so the getter
                    ' keeps returning an empty string for this style.
                    If mvarItemQueryDifferenceRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryDifferenceRightStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' One element backs both IQueryCustomStyle.QueryMaxStyle and IQueryTableStyle.QueryMaxStyle,
    ''' so a value set through either interface is read back through the other.
    ''' </summary>
    Public Property QueryMaxStyle As String Implements IQueryCustomStyle.QueryMaxStyle, IQueryTableStyle.QueryMaxStyle
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryMaxStyle Is Nothing Then
                Return auxReturn
            Else
                ' A missing child list and an empty child list each return "" before any child is
                ' touched, so ChildNodes(0) below is read only when at least one child exists.
                If mvarItemQueryMaxStyle.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryMaxStyle.ChildNodes.Count <= 0 Then Return auxReturn

                ' The narrowing assignment on the next line runs only after the type-name check,
                ' so converting the XmlNode to XmlCDataSection cannot meet a node of the wrong
                ' type.
                If mvarItemQueryMaxStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryMaxStyle.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                ' Trim removes tabs and line breaks as well as spaces. For example, a CDATA
                ' holding a tab, then "bold", then a line break comes back as "bold".
                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            ' Creating the element dereferences both mvarQueryDocument and mvarItemRoot, so the
            ' document and its root must already be set before the first assignment to this style.
            If mvarItemQueryMaxStyle Is Nothing Then
                mvarItemQueryMaxStyle = mvarQueryDocument.CreateElement("QueryMaxStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMaxStyle)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryMaxStyle.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                ' This branch appends a CDATA section to an element that has no children. The
                ' element is already attached to the root, so only the new child is added before
                ' saving.
                If mvarItemQueryMaxStyle.ChildNodes Is Nothing Or mvarItemQueryMaxStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryMaxStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    ' When the first child is CDATA, its Value is replaced, and any later children
                    ' the element may hold are left as they are.
                    If mvarItemQueryMaxStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryMaxStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' QueryMinStyle pairs with QueryMaxStyle: it uses the same pattern, but its own element and
    ''' cached field, so the two values never overwrite each other.
    ''' </summary>
    Public Property QueryMinStyle As String Implements IQueryCustomStyle.QueryMinStyle, IQueryTableStyle.QueryMinStyle
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryMinStyle Is Nothing Then
                Return auxReturn
            Else
                If mvarItemQueryMinStyle.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryMinStyle.ChildNodes.Count <= 0 Then Return auxReturn

                ' Like the other getters, this reads child 0 only. A CDATA section placed after a
                ' text node inside QueryMinStyle is ignored, and the result is then an empty
                ' string.
                If mvarItemQueryMinStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryMinStyle.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                ' Whitespace-only content trims to "", the same result as a missing element, so a
                ' caller checking for an empty string treats both as "no style set".
                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            ' New elements are appended after any existing children of the root. The position of
            ' QueryMinStyle in the saved file therefore depends on the order in which styles are
            ' first set.
            If mvarItemQueryMinStyle Is Nothing Then
                mvarItemQueryMinStyle = mvarQueryDocument.CreateElement("QueryMinStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMinStyle)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryMinStyle.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                ' Setting an empty string still creates or fills the element with an empty CDATA
                ' section and saves the file. Reading it back then returns "" just as before.
                If mvarItemQueryMinStyle.ChildNodes Is Nothing Or mvarItemQueryMinStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryMinStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryMinStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryMinStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' IQueryPercentStyle and IQueryTableStyle both map to this property, so both interfaces share
    ''' the QueryPercentInSeriesBottomStyle element.
    ''' </summary>
    Public Property QueryPercentInSeriesBottomStyle As String Implements IQueryPercentStyle.QueryPercentInSeriesBottomStyle, IQueryTableStyle.QueryPercentInSeriesBottomStyle
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
                Return auxReturn
            Else
                If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes.Count <= 0 Then Return auxReturn

                ' The type name is compared as a string, so a node type derived from
                ' XmlCDataSection would not match and would read as empty.
                If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                ' The trimmed text is returned, while the stored CDATA keeps its original spacing
                ' until the setter overwrites it.
                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            ' The element is named after the property, QueryPercentInSeriesBottomStyle, which is
            ' the tag that holds this value in the saved XML.
            If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
                mvarItemQueryPercentInSeriesBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesBottomStyle)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSeriesBottomStyle.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                ' An empty existing element receives a new CDATA child, and the file is saved
                ' before the property returns.
                If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSeriesBottomStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSeriesBottomStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property follows the same read and write rules as the series bottom style, but uses the
    ''' separate QueryPercentInSeriesRightBottomStyle element.
    ''' </summary>
    Public Property QueryPercentInSeriesRightBottomStyle As String Implements IQueryPercentStyle.QueryPercentInSeriesRightBottomStyle, IQueryTableStyle.QueryPercentInSeriesRightBottomStyle
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
                Return auxReturn
            Else
                If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes.Count <= 0 Then Return auxReturn

                ' A matching first child yields its raw Value. Any text outside that first CDATA
                ' section does not contribute to the result.
                If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            ' A first set on a style whose element was never loaded or created adds exactly one
            ' new element. Later sets go through the else branch and never add a second element.
            If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
                mvarItemQueryPercentInSeriesRightBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightBottomStyle)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    ' Overwriting the existing CDATA keeps the element's position in the document
                    ' and changes only its text, and then the file is saved.
                    If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The series right style is stored in its own QueryPercentInSeriesRightStyle element and is
    ''' exposed through both the percent and the table style interfaces.
    ''' </summary>
    Public Property QueryPercentInSeriesRightStyle As String Implements IQueryPercentStyle.QueryPercentInSeriesRightStyle, IQueryTableStyle.QueryPercentInSeriesRightStyle
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
                Return auxReturn
            Else
                If mvarItemQueryPercentInSeriesRightStyle.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryPercentInSeriesRightStyle.ChildNodes.Count <= 0 Then Return auxReturn

                ' Example: a CDATA holding "  color:blue  " makes this check pass, auxReturn
                ' becomes that text, and the Trim below returns "color:blue".
                If mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            ' Once created here, the element is kept in mvarItemQueryPercentInSeriesRightStyle,
            ' and that field is what the getter reads afterwards.
            If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
                mvarItemQueryPercentInSeriesRightStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightStyle)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSeriesRightStyle.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSeriesRightStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSeriesRightStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSeriesRightStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The set-based percent styles mirror the series-based ones; each of the three positions
    ''' (bottom, right bottom, right) has its own element.
    ''' </summary>
    Public Property QueryPercentInSetBottomStyle As String Implements IQueryPercentStyle.QueryPercentInSetBottomStyle, IQueryTableStyle.QueryPercentInSetBottomStyle
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryPercentInSetBottomStyle Is Nothing Then
                Return auxReturn
            Else
                If mvarItemQueryPercentInSetBottomStyle.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryPercentInSetBottomStyle.ChildNodes.Count <= 0 Then Return auxReturn

                ' Only the first child node decides the result. A second CDATA section in the same
                ' element is never read or written by this property.
                If mvarItemQueryPercentInSetBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSetBottomStyle.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            ' The save on each branch that changes the document persists that one change, so an
            ' exception from Save leaves the in-memory document already changed.
            If mvarItemQueryPercentInSetBottomStyle Is Nothing Then
                mvarItemQueryPercentInSetBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSetBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetBottomStyle)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetBottomStyle.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSetBottomStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSetBottomStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetBottomStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryPercentInSetBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSetBottomStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property reads and writes QueryPercentInSetRightBottomStyle with the same
    ''' element-then-CDATA layout as every other style here.
    ''' </summary>
    Public Property QueryPercentInSetRightBottomStyle As String Implements IQueryPercentStyle.QueryPercentInSetRightBottomStyle, IQueryTableStyle.QueryPercentInSetRightBottomStyle
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
                Return auxReturn
            Else
                If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes.Count <= 0 Then Return auxReturn

                If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            ' Because the element is appended to mvarItemRoot, it becomes a direct child of that
            ' root rather than being nested under another style element.
            If mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
                mvarItemQueryPercentInSetRightBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSetRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightBottomStyle)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetRightBottomStyle.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSetRightBottomStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetRightBottomStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The set right style is kept separate from the series right style, so changing one never
    ''' alters the other's element.
    ''' </summary>
    Public Property QueryPercentInSetRightStyle As String Implements IQueryPercentStyle.QueryPercentInSetRightStyle, IQueryTableStyle.QueryPercentInSetRightStyle
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryPercentInSetRightStyle Is Nothing Then
                Return auxReturn
            Else
                If mvarItemQueryPercentInSetRightStyle.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryPercentInSetRightStyle.ChildNodes.Count <= 0 Then Return auxReturn

                If mvarItemQueryPercentInSetRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSetRightStyle.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryPercentInSetRightStyle Is Nothing Then
                mvarItemQueryPercentInSetRightStyle = mvarQueryDocument.CreateElement("QueryPercentInSetRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightStyle)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetRightStyle.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSetRightStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSetRightStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetRightStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    ' A non-CDATA first child makes this assignment a no-op, with no save. The
                    ' value is then lost silently, and the stored state stays as it was.
                    If mvarItemQueryPercentInSetRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryPercentInSetRightStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The rank styles implement IQueryCustomStyle rather than IQueryPercentStyle, alongside
    ''' IQueryTableStyle, and share the same CDATA storage pattern.
    ''' </summary>
    Public Property QueryRankBottomStyle As String Implements IQueryCustomStyle.QueryRankBottomStyle, IQueryTableStyle.QueryRankBottomStyle
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryRankBottomStyle Is Nothing Then
                Return auxReturn
            Else
                If mvarItemQueryRankBottomStyle.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryRankBottomStyle.ChildNodes.Count <= 0 Then Return auxReturn

                ' The cast below happens only after this check passes. An element whose first
                ' child is a text node returns "" rather than that node's text.
                If mvarItemQueryRankBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryRankBottomStyle.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            ' The first assignment creates the QueryRankBottomStyle element and its CDATA
            ' together, and writes the file once.
            If mvarItemQueryRankBottomStyle Is Nothing Then
                mvarItemQueryRankBottomStyle = mvarQueryDocument.CreateElement("QueryRankBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankBottomStyle)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankBottomStyle.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryRankBottomStyle.ChildNodes Is Nothing Or mvarItemQueryRankBottomStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryRankBottomStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryRankBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryRankBottomStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours, this property implements only IQueryTableStyle, so it has no
    ''' counterpart in the custom or percent style interfaces.
    ''' </summary>
    Public Property QueryStyleType_Table As String Implements IQueryTableStyle.QueryStyleType_Table
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryStyleType_Table Is Nothing Then
                Return auxReturn
            Else
                If mvarItemQueryStyleType_Table.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryStyleType_Table.ChildNodes.Count <= 0 Then Return auxReturn

                If mvarItemQueryStyleType_Table.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryStyleType_Table.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                ' The getter behaves the same as the style getters: it returns the trimmed CDATA
                ' text, or "" when the element, its children or a CDATA first child is missing.
                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryStyleType_Table Is Nothing Then
                ' The element is named TableStyleType, not after the property, so in the saved XML
                ' this value is found under that tag.
                mvarItemQueryStyleType_Table = mvarQueryDocument.CreateElement("TableStyleType")
                mvarItemRoot.AppendChild(mvarItemQueryStyleType_Table)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryStyleType_Table.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryStyleType_Table.ChildNodes Is Nothing Or mvarItemQueryStyleType_Table.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryStyleType_Table.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryStyleType_Table.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryStyleType_Table.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The last rank style shares its storage rules with QueryRankBottomStyle, but lives in a
    ''' separate QueryRankRightBottomStyle element.
    ''' </summary>
    Public Property QueryRankRightBottomStyle As String Implements IQueryCustomStyle.QueryRankRightBottomStyle, IQueryTableStyle.QueryRankRightBottomStyle
        Get
            Dim auxReturn As String = ""
            If mvarItemQueryRankRightBottomStyle Is Nothing Then
                Return auxReturn
            Else
                If mvarItemQueryRankRightBottomStyle.ChildNodes Is Nothing Then Return auxReturn
                If mvarItemQueryRankRightBottomStyle.ChildNodes.Count <= 0 Then Return auxReturn

                If mvarItemQueryRankRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                    Dim aux As System.Xml.XmlCDataSection = mvarItemQueryRankRightBottomStyle.ChildNodes(0)
                    auxReturn = aux.Value
                End If

                Return auxReturn.Trim()
            End If
        End Get
        Set(ByVal Value As String)
            ' As in every setter here, the document and root must exist at this point, and the
            ' element is appended to the root before its CDATA child is added.
            If mvarItemQueryRankRightBottomStyle Is Nothing Then
                mvarItemQueryRankRightBottomStyle = mvarQueryDocument.CreateElement("QueryRankRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightBottomStyle)

                Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankRightBottomStyle.AppendChild(newCData)

                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryRankRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryRankRightBottomStyle.ChildNodes.Count <= 0 Then
                    Dim newCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryRankRightBottomStyle.AppendChild(newCData)
                    QueryDocument.Save(mvarItemFile)
                Else
                    ' After a successful overwrite the file is saved, so the next load of the
                    ' document shows the new value under QueryRankRightBottomStyle.
                    If mvarItemQueryRankRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim aux As System.Xml.XmlCDataSection = mvarItemQueryRankRightBottomStyle.ChildNodes(0)
                        aux.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property


#End Region


End Class
