' Stores table style strings as CDATA text inside child elements of mvarItemRoot, one element per
' style, and writes the XML document after every change. Each property works through a cached
' element field. The getter returns the trimmed text of the element's first child when that child
' is a CDATA section, and an empty string otherwise. The setter creates the element and its CDATA
' node on first use, adds a CDATA node to an element with no children, or overwrites the first
' CDATA child in place. New nodes come from QueryStaticReport.QueryDocument, so mvarItemRoot must
' be set, and must belong to that document, before any setter runs.
Imports GarroTix.Adomd.InteropAdomd.Parser
Imports System.ComponentModel
Imports GarroTix.Adomd.MiniGraph
Imports GarroTix.Adomd.InteropAdomd.QueryContext
Imports System.Xml
Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle, IQueryDisplayMode, IQueryStaticReportPanelStyle, IQueryGraphStyle
#Region " Private Components "
#End Region
#Region " Common Properties "

    ''' <summary>
    ''' Reads the CDATA child of its element. The setter follows the same three cases as
    ''' QueryMaxStyle and saves after each change.
    ''' </summary>
    Public Property QueryDifferenceRightStyle() As String Implements IQueryTableStyle.QueryDifferenceRightStyle
        Get
            ' The empty string is the result in every fallback case below: no cached element, no
            ' children, or a first child that is not CDATA.
            Dim strResult As String = ""

            ' A Nothing field means this panel has no element for this style yet; only the setter
            ' fills the field in, so a get before any set returns "".
            If mvarItemQueryDifferenceRightStyle Is Nothing Then
                Return strResult
            End If

            If mvarItemQueryDifferenceRightStyle.ChildNodes Is Nothing Then
                Return strResult
            End If

            ' An element with no children, such as <QueryDifferenceRightStyle/>, returns "" here
            ' instead of failing on the ChildNodes(0) index below.
            If mvarItemQueryDifferenceRightStyle.ChildNodes.Count <= 0 Then
                Return strResult
            End If

            Dim objItemCData As XmlCDataSection

            ' Only the first child is examined, and it must match the exact runtime type name. A
            ' text node or comment at position 0 makes the getter return "" even when a CDATA
            ' section follows it.
            If mvarItemQueryDifferenceRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objItemCData = mvarItemQueryDifferenceRightStyle.ChildNodes(0)
                strResult = objItemCData.Value
            End If

            ' Only the read is trimmed: a stored CDATA of "  red  " comes back as "red", while the
            ' document keeps the spaces.
            Return strResult.Trim

        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryDifferenceRightStyle Is Nothing Then
                ' The new element is appended as the last child of mvarItemRoot and kept in the
                ' field, so later gets and sets reuse this node instead of adding a second element
                ' of the same name.
                mvarItemQueryDifferenceRightStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryDifferenceRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightStyle)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryDifferenceRightStyle.AppendChild(newCdata)
                ' Each branch saves on its own, so every assignment reaches storage at once;
                ' setting five styles in a row causes five saves.
                Me.QueryStaticReport.SaveDocument()
            Else
                If mvarItemQueryDifferenceRightStyle.ChildNodes Is Nothing = True Or mvarItemQueryDifferenceRightStyle.ChildNodes.Count <= 0 Then
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryDifferenceRightStyle.AppendChild(newCdata)
                    Me.QueryStaticReport.SaveDocument()
                Else
                    ' If the first child is some other node type, nothing is written and nothing
                    ' is saved, and the assigned value is lost without notice.
                    If mvarItemQueryDifferenceRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryDifferenceRightStyle.ChildNodes(0)
                        ' The existing CDATA node is edited in place rather than replaced, so any
                        ' further children of the element stay untouched.
                        newCdata.Value = Value
                        Me.QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set

    End Property
    ''' <summary>
    ''' Reads and writes the CDATA of the QueryMaxStyle element through the cached field
    ''' mvarItemQueryMaxStyle, using the same read and write steps as QueryDifferenceRightStyle
    ''' above.
    ''' </summary>
    Public Property QueryMaxStyle() As String Implements IQueryTableStyle.QueryMaxStyle
        Get
            Dim value As String = ""
            If mvarItemQueryMaxStyle Is Nothing Then
                Return value
            End If
            ' The nested guards make sure ChildNodes(0) is only indexed when at least one child
            ' exists.
            If mvarItemQueryMaxStyle.ChildNodes Is Nothing Then
                Return value
            Else
                If mvarItemQueryMaxStyle.ChildNodes.Count <= 0 Then
                    Return value
                Else
                    If mvarItemQueryMaxStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection = mvarItemQueryMaxStyle.ChildNodes(0)
                        value = cdata.Value
                    End If
                    ' value is still "" when the first child is not CDATA, so this Trim acts
                    ' either on the stored text or on the empty default.
                    Return value.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryMaxStyle Is Nothing Then
                ' On first assignment the element is named QueryMaxStyle; that is the name to look
                ' for under the root in the saved file.
                mvarItemQueryMaxStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryMaxStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMaxStyle)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryMaxStyle.AppendChild(newCdata)
                Me.QueryStaticReport.SaveDocument()
            Else
                ' An element that exists but is empty gets a new CDATA child instead of being
                ' recreated, so it keeps its position under mvarItemRoot.
                If mvarItemQueryMaxStyle.ChildNodes Is Nothing = True Or mvarItemQueryMaxStyle.ChildNodes.Count <= 0 Then
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryMaxStyle.AppendChild(newCdata)
                    Me.QueryStaticReport.SaveDocument()
                Else
                    If mvarItemQueryMaxStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryMaxStyle.ChildNodes(0)
                        ' Assigning "" stores an empty CDATA section. The element stays in place
                        ' and the getter returns "" for it, the same as for a missing element.
                        newCdata.Value = Value
                        Me.QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Backed by the field mvarItemQueryStyleType_Table, but the XML element is named
    ''' TableStyleType rather than after the property, so search the saved file for that name.
    ''' </summary>
    Public Property QueryStyleType_Table() As String Implements IQueryTableStyle.QueryStyleType_Table
        Get
            Dim value As String = ""
            If mvarItemQueryStyleType_Table Is Nothing Then
                Return value
            End If
            If mvarItemQueryStyleType_Table.ChildNodes Is Nothing Then
                Return value
            Else
                If mvarItemQueryStyleType_Table.ChildNodes.Count <= 0 Then
                    Return value
                Else
                    ' As with the other styles, only a CDATA first child counts; plain text
                    ' written into TableStyleType by hand reads back as "".
                    If mvarItemQueryStyleType_Table.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection = mvarItemQueryStyleType_Table.ChildNodes(0)
                        value = cdata.Value
                    End If
                    Return value.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryStyleType_Table Is Nothing Then
                ' The element name TableStyleType is fixed here; changing it would leave files
                ' saved earlier with an element this code no longer creates under that name.
                mvarItemQueryStyleType_Table = Me.QueryStaticReport.QueryDocument.CreateElement("TableStyleType")
                mvarItemRoot.AppendChild(mvarItemQueryStyleType_Table)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryStyleType_Table.AppendChild(newCdata)
                ' Unlike the other setters in this file, this one saves through
                ' Me.QueryDocument.Save to the path in mvarItemFile rather than calling
                ' QueryStaticReport.SaveDocument, while the nodes themselves are created in
                ' QueryStaticReport.QueryDocument.
                Me.QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryStyleType_Table.ChildNodes Is Nothing = True Or mvarItemQueryStyleType_Table.ChildNodes.Count <= 0 Then
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryStyleType_Table.AppendChild(newCdata)
                    ' This is the same save call as in the first branch, applied after a CDATA
                    ' child is added to an empty TableStyleType element.
                    Me.QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryStyleType_Table.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryStyleType_Table.ChildNodes(0)
                        newCdata.Value = Value
                        ' The in-place update also goes through
                        ' Me.QueryDocument.Save(mvarItemFile); a first child that is not CDATA
                        ' skips both the write and the save.
                        Me.QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the CDATA of the QueryMinStyle element through mvarItemQueryMinStyle. Apart
    ''' from the field and element name, its steps match QueryMaxStyle.
    ''' </summary>
    Public Property QueryMinStyle() As String Implements IQueryTableStyle.QueryMinStyle
        Get
            Dim value As String = ""
            If mvarItemQueryMinStyle Is Nothing Then
                Return value
            End If
            ' The getter has no side effects: it never creates the element, so reading a style
            ' does not change or save the document.
            If mvarItemQueryMinStyle.ChildNodes Is Nothing Then
                Return value
            Else
                If mvarItemQueryMinStyle.ChildNodes.Count <= 0 Then
                    Return value
                Else
                    If mvarItemQueryMinStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection = mvarItemQueryMinStyle.ChildNodes(0)
                        value = cdata.Value
                    End If
                    ' A CDATA value of " italic " is returned as "italic"; an element whose only
                    ' child is a text node returns "".
                    Return value.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryMinStyle Is Nothing Then
                ' The element is created once per panel; afterwards the non-Nothing field sends
                ' every set into the update branches.
                mvarItemQueryMinStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryMinStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMinStyle)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryMinStyle.AppendChild(newCdata)
                Me.QueryStaticReport.SaveDocument()
            Else
                ' This branch covers an element that is present but has no content, for example
                ' after the CDATA node was removed elsewhere.
                If mvarItemQueryMinStyle.ChildNodes Is Nothing = True Or mvarItemQueryMinStyle.ChildNodes.Count <= 0 Then
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryMinStyle.AppendChild(newCdata)
                    Me.QueryStaticReport.SaveDocument()
                Else
                    If mvarItemQueryMinStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryMinStyle.ChildNodes(0)
                        ' Only the first child is overwritten, so a second CDATA section in the
                        ' same element is neither read nor updated.
                        newCdata.Value = Value
                        Me.QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the style text in the QueryPercentInSeriesBottomStyle element through
    ''' mvarItemQueryPercentInSeriesBottomStyle, with the same getter and setter cases as the styles
    ''' above.
    ''' </summary>
    Public Property QueryPercentInSeriesBottomStyle() As String Implements IQueryTableStyle.QueryPercentInSeriesBottomStyle
        Get
            Dim value As String = ""
            If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
                Return value
            End If
            If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes Is Nothing Then
                Return value
            Else
                If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes.Count <= 0 Then
                    Return value
                Else
                    ' The type test compares the full type name string, so only a node whose
                    ' runtime type is exactly XmlCDataSection passes.
                    If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection = mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0)
                        value = cdata.Value
                    End If
                    ' Returning the trimmed text means callers never see leading or trailing
                    ' whitespace from the stored CDATA.
                    Return value.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
                ' Creating the element and its CDATA before the save means the first save already
                ' contains the value, with no empty element written first.
                mvarItemQueryPercentInSeriesBottomStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSeriesBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesBottomStyle)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSeriesBottomStyle.AppendChild(newCdata)
                Me.QueryStaticReport.SaveDocument()
            Else
                If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes Is Nothing = True Or mvarItemQueryPercentInSeriesBottomStyle.ChildNodes.Count <= 0 Then
                    ' Reached when the cached element exists but has no children; after the
                    ' append, the next get finds the new CDATA at position 0.
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSeriesBottomStyle.AppendChild(newCdata)
                    Me.QueryStaticReport.SaveDocument()
                Else
                    If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0)
                        ' The setter does not trim, so the document keeps exactly what was
                        ' assigned, while the getter returns the trimmed form.
                        newCdata.Value = Value
                        Me.QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the style text in the QueryPercentInSeriesRightBottomStyle element through its cached
    ''' field, following the same three setter cases and the getter fallback to "".
    ''' </summary>
    Public Property QueryPercentInSeriesRightBottomStyle() As String Implements IQueryTableStyle.QueryPercentInSeriesRightBottomStyle
        Get
            Dim value As String = ""
            If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
                Return value
            End If
            If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes Is Nothing Then
                Return value
            Else
                If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes.Count <= 0 Then
                    Return value
                Else
                    ' Whitespace-only CDATA, for example "   ", passes this test, and the Trim
                    ' below turns it into "".
                    If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection = mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0)
                        value = cdata.Value
                    End If
                    Return value.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
                ' The element is appended under mvarItemRoot, so the order of style elements in
                ' the file follows the order in which each style was first assigned.
                mvarItemQueryPercentInSeriesRightBottomStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSeriesRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightBottomStyle)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(newCdata)
                Me.QueryStaticReport.SaveDocument()
            Else
                If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes Is Nothing = True Or mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes.Count <= 0 Then
                    ' Appending here leaves the element where it already sits under the root; only
                    ' its content changes.
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(newCdata)
                    Me.QueryStaticReport.SaveDocument()
                Else
                    If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0)
                        ' Assigning the same value again still triggers a save, because there is
                        ' no comparison with the current text.
                        newCdata.Value = Value
                        Me.QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the style text in the QueryPercentInSeriesRightStyle element through
    ''' mvarItemQueryPercentInSeriesRightStyle, with the same guards and save-per-assignment
    ''' behaviour.
    ''' </summary>
    Public Property QueryPercentInSeriesRightStyle() As String Implements IQueryTableStyle.QueryPercentInSeriesRightStyle
        Get
            Dim value As String = ""
            If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
                Return value
            End If
            ' The guards run in order: field, child list, child count, then the node type of the
            ' first child.
            If mvarItemQueryPercentInSeriesRightStyle.ChildNodes Is Nothing Then
                Return value
            Else
                If mvarItemQueryPercentInSeriesRightStyle.ChildNodes.Count <= 0 Then
                    Return value
                Else
                    If mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection = mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0)
                        value = cdata.Value
                    End If
                    ' An element holding a non-CDATA first node falls through to this line with
                    ' value still "", so the caller gets "" rather than an error.
                    Return value.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
                ' Once this element exists, the field keeps pointing at it, so later assignments
                ' update this node rather than searching the document again.
                mvarItemQueryPercentInSeriesRightStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSeriesRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightStyle)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSeriesRightStyle.AppendChild(newCdata)
                Me.QueryStaticReport.SaveDocument()
            Else
                If mvarItemQueryPercentInSeriesRightStyle.ChildNodes Is Nothing = True Or mvarItemQueryPercentInSeriesRightStyle.ChildNodes.Count <= 0 Then
                    ' The CDATA node is created from the assigned string as is, so characters such
                    ' as < or & are stored without escaping inside the section.
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSeriesRightStyle.AppendChild(newCdata)
                    Me.QueryStaticReport.SaveDocument()
                Else
                    If mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0)
                        ' The in-place update keeps the node identity, so other code holding a
                        ' reference to this CDATA node sees the new value.
                        newCdata.Value = Value
                        Me.QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the style text in the QueryPercentInSetBottomStyle element through its cached field;
    ''' getter and setter follow the same cases as the series styles above.
    ''' </summary>
    Public Property QueryPercentInSetBottomStyle() As String Implements IQueryTableStyle.QueryPercentInSetBottomStyle
        Get
            Dim value As String = ""
            If mvarItemQueryPercentInSetBottomStyle Is Nothing Then
                Return value
            End If
            If mvarItemQueryPercentInSetBottomStyle.ChildNodes Is Nothing Then
                Return value
            Else
                If mvarItemQueryPercentInSetBottomStyle.ChildNodes.Count <= 0 Then
                    Return value
                Else
                    ' Only position 0 is checked; an element saved with a comment before its CDATA
                    ' will always read as "".
                    If mvarItemQueryPercentInSetBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection = mvarItemQueryPercentInSetBottomStyle.ChildNodes(0)
                        value = cdata.Value
                    End If
                    Return value.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryPercentInSetBottomStyle Is Nothing Then
                ' The element name matches the property name here, so QueryPercentInSetBottomStyle
                ' is the tag to look for in the saved file.
                mvarItemQueryPercentInSetBottomStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSetBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetBottomStyle)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetBottomStyle.AppendChild(newCdata)
                Me.QueryStaticReport.SaveDocument()
            Else
                If mvarItemQueryPercentInSetBottomStyle.ChildNodes Is Nothing = True Or mvarItemQueryPercentInSetBottomStyle.ChildNodes.Count <= 0 Then
                    ' Reached when the element is present but empty; the value becomes its first
                    ' and only child.
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetBottomStyle.AppendChild(newCdata)
                    Me.QueryStaticReport.SaveDocument()
                Else
                    If mvarItemQueryPercentInSetBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryPercentInSetBottomStyle.ChildNodes(0)
                        ' A save follows each write, so a failure in SaveDocument reaches the
                        ' caller after the in-memory node has already changed.
                        newCdata.Value = Value
                        Me.QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the style text in the QueryPercentInSetRightBottomStyle element through
    ''' mvarItemQueryPercentInSetRightBottomStyle, with the same three-way setter and "" fallback.
    ''' </summary>
    Public Property QueryPercentInSetRightBottomStyle() As String Implements IQueryTableStyle.QueryPercentInSetRightBottomStyle
        Get
            Dim value As String = ""
            If mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
                Return value
            End If
            If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes Is Nothing Then
                Return value
            Else
                If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes.Count <= 0 Then
                    Return value
                Else
                    ' CDATA is the only content this getter recognises; element text written any
                    ' other way is treated as absent.
                    If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection = mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0)
                        value = cdata.Value
                    End If
                    Return value.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
                ' Creating the element here is the only way this field goes from Nothing to set in
                ' the code shown.
                mvarItemQueryPercentInSetRightBottomStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSetRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightBottomStyle)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetRightBottomStyle.AppendChild(newCdata)
                Me.QueryStaticReport.SaveDocument()
            Else
                If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes Is Nothing = True Or mvarItemQueryPercentInSetRightBottomStyle.ChildNodes.Count <= 0 Then
                    ' After this append the element has exactly one child, so the next get reads
                    ' this CDATA as ChildNodes(0).
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetRightBottomStyle.AppendChild(newCdata)
                    Me.QueryStaticReport.SaveDocument()
                Else
                    If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0)
                        ' Reassigning the Value of an existing XmlCDataSection changes its text
                        ' but keeps its place in the element.
                        newCdata.Value = Value
                        Me.QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the style text in the QueryPercentInSetRightStyle element through its cached field,
    ''' mirroring QueryPercentInSetRightBottomStyle apart from the element name.
    ''' </summary>
    Public Property QueryPercentInSetRightStyle() As String Implements IQueryTableStyle.QueryPercentInSetRightStyle
        Get
            Dim value As String = ""
            If mvarItemQueryPercentInSetRightStyle Is Nothing Then
                Return value
            End If
            If mvarItemQueryPercentInSetRightStyle.ChildNodes Is Nothing Then
                Return value
            Else
                If mvarItemQueryPercentInSetRightStyle.ChildNodes.Count <= 0 Then
                    Return value
                Else
                    ' The getter reads the value only when this check succeeds; otherwise it keeps
                    ' the "" default.
                    If mvarItemQueryPercentInSetRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection = mvarItemQueryPercentInSetRightStyle.ChildNodes(0)
                        value = cdata.Value
                    End If
                    Return value.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryPercentInSetRightStyle Is Nothing Then
                ' The element and its CDATA are built from QueryStaticReport.QueryDocument, the
                ' same document SaveDocument writes, so the new node is included in that save.
                mvarItemQueryPercentInSetRightStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSetRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightStyle)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetRightStyle.AppendChild(newCdata)
                Me.QueryStaticReport.SaveDocument()
            Else
                If mvarItemQueryPercentInSetRightStyle.ChildNodes Is Nothing = True Or mvarItemQueryPercentInSetRightStyle.ChildNodes.Count <= 0 Then
                    ' The existing element is kept and filled, so its attributes and position
                    ' under the root are preserved.
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetRightStyle.AppendChild(newCdata)
                    Me.QueryStaticReport.SaveDocument()
                Else
                    If mvarItemQueryPercentInSetRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryPercentInSetRightStyle.ChildNodes(0)
                        ' A non-CDATA first child prevents this update and the save, so the
                        ' document is left unchanged.
                        newCdata.Value = Value
                        Me.QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the style text in the QueryRankBottomStyle element through
    ''' mvarItemQueryRankBottomStyle, the last style in this group, with the same read and write
    ''' rules as the ones above.
    ''' </summary>
    Public Property QueryRankBottomStyle() As String Implements IQueryTableStyle.QueryRankBottomStyle
        Get
            Dim value As String = ""
            If mvarItemQueryRankBottomStyle Is Nothing Then
                Return value
            End If
            If mvarItemQueryRankBottomStyle.ChildNodes Is Nothing Then
                Return value
            Else
                If mvarItemQueryRankBottomStyle.ChildNodes.Count <= 0 Then
                    Return value
                Else
                    ' A first child of any other type leaves value as "", so a malformed element
                    ' reads the same as a missing one.
                    If mvarItemQueryRankBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection = mvarItemQueryRankBottomStyle.ChildNodes(0)
                        value = cdata.Value
                    End If
                    ' Returning the trimmed text keeps the results comparable across all style
                    ' properties in this file.
                    Return value.Trim
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Dim newCdata As XmlCDataSection
            If mvarItemQueryRankBottomStyle Is Nothing Then
                ' The element is named QueryRankBottomStyle and appended last under mvarItemRoot
                ' when this style is first set.
                mvarItemQueryRankBottomStyle = Me.QueryStaticReport.QueryDocument.CreateElement("QueryRankBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankBottomStyle)
                newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankBottomStyle.AppendChild(newCdata)
                Me.QueryStaticReport.SaveDocument()
            Else
                If mvarItemQueryRankBottomStyle.ChildNodes Is Nothing = True Or mvarItemQueryRankBottomStyle.ChildNodes.Count <= 0 Then
                    ' Content is added to the empty existing element, and the document is saved
                    ' right after.
                    newCdata = Me.QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryRankBottomStyle.AppendChild(newCdata)
                    Me.QueryStaticReport.SaveDocument()
                Else
                    If mvarItemQueryRankBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        newCdata = mvarItemQueryRankBottomStyle.ChildNodes(0)
                        ' The existing CDATA is overwritten and saved, so the rank bottom style
                        ' read back is the new value, trimmed.
                        newCdata.Value = Value
                        Me.QueryStaticReport.SaveDocument()
                    End If
                End If
            End If
        End Set
    End Property
#End Region
End Class
