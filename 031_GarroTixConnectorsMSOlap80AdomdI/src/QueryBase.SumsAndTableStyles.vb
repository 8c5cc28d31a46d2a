' Keeps a query's table style texts and its table results display mode in an XML document, one
' child element of mvarItemRoot per setting, with each element cached in an mvarItem field. Each
' style property reads the CDATA section that is the first child of its element and returns it
' trimmed, or an empty string when the element, its children or that CDATA node is absent. Each
' style setter creates the element on first use, appends or overwrites the CDATA text, then writes
' the whole document to mvarItemFile, so every assignment is a full save. The results mode is held
' instead in a "value" attribute, and any form of it the getter cannot match reads back as
' ModeFlat. Setters need mvarItemRoot, the document and mvarItemFile in place before they are
' first called.
Imports System.Data.OleDb
Imports GarroTix.Orion
Imports GarroTix.Utility.Exceptions
Imports System.Xml

Imports GarroTix
Partial Public Class QueryBase
    Inherits BaseObject
    Implements IQueryStatistics, IQueryTableStyle, IQueryDisplayMode, IQueryGraphStyle


    ''' <summary>
    ''' Style text kept as CDATA inside a "QueryRankRightStyle" element under mvarItemRoot; the
    ''' getter hands back trimmed text and the setter stores Value exactly as given, then saves the
    ''' file.
    ''' </summary>
    Public Property QueryRankRightStyle() As String Implements IQueryTableStyle.QueryRankRightStyle
        Get
            ' The empty string covers every case that finds no CDATA text, so a caller cannot tell
            ' a style that was never set from one set to blanks.
            Dim s As String = ""
            ' The three guards run in order (no element, no child list, no children) and each
            ' returns before ChildNodes(0) is indexed, so an empty element never reaches the
            ' indexer.
            If mvarItemQueryRankRightStyle Is Nothing Then Return s
            If mvarItemQueryRankRightStyle.ChildNodes Is Nothing Then Return s
            If mvarItemQueryRankRightStyle.ChildNodes.Count <= 0 Then Return s
            ' Only the first child is examined, and it is recognised by its runtime type name; a
            ' plain text node or a comment in that position yields an empty string even when it
            ' holds text.
            If mvarItemQueryRankRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim cdata As XmlCDataSection
                cdata = mvarItemQueryRankRightStyle.ChildNodes(0)
                s = cdata.Value
            End If
            ' Trimming happens on read only: after setting "  bold " the element holds "  bold "
            ' while this getter returns "bold".
            Return s.Trim
        End Get
        Set(ByVal Value As String)
            ' First assignment: the new element is cached in the field, so later reads and writes
            ' reuse this same node rather than searching the document for it.
            If mvarItemQueryRankRightStyle Is Nothing Then
                ' This setter builds its nodes through mvarQueryDocument while the others here use
                ' QueryDocument; AppendChild accepts a node only if it belongs to the same
                ' document as mvarItemRoot.
                mvarItemQueryRankRightStyle = mvarQueryDocument.CreateElement("QueryRankRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightStyle)
                Dim cdata As XmlCDataSection
                cdata = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankRightStyle.AppendChild(cdata)
                ' Every successful assignment rewrites the entire document to mvarItemFile;
                ' setting several styles in a row saves the file once per property.
                QueryDocument.Save(mvarItemFile)
            Else
                ' Element present but empty, for example written as <QueryRankRightStyle/>: a
                ' fresh CDATA section becomes its first child.
                If mvarItemQueryRankRightStyle.ChildNodes Is Nothing Or mvarItemQueryRankRightStyle.ChildNodes.Count <= 0 Then
                    Dim cdata As XmlCDataSection
                    cdata = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryRankRightStyle.AppendChild(cdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    ' Existing CDATA is overwritten in place. When the first child is some other
                    ' node type, no branch runs, so the new value is not stored and no save
                    ' happens.
                    If mvarItemQueryRankRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection
                        cdata = mvarItemQueryRankRightStyle.ChildNodes(0)
                        cdata.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If

                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same storage scheme as the rank style, under an element named "QuerySumsBottomStyle", with
    ''' the same empty-string result on read and the same three write paths.
    ''' </summary>
    Public Property QuerySumsBottomStyle() As String Implements IQueryTableStyle.QuerySumsBottomStyle
        Get
            Dim s As String = ""
            If mvarItemQuerySumsBottomStyle Is Nothing Then Return s
            If mvarItemQuerySumsBottomStyle.ChildNodes Is Nothing Then Return s
            If mvarItemQuerySumsBottomStyle.ChildNodes.Count <= 0 Then Return s
            ' A CDATA section that holds only whitespace passes this test and then trims to an
            ' empty string, the same result as a missing element.
            If mvarItemQuerySumsBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim cdata As XmlCDataSection
                cdata = mvarItemQuerySumsBottomStyle.ChildNodes(0)
                s = cdata.Value
            End If
            Return s.Trim
        End Get
        Set(ByVal Value As String)
            ' A newly created element is appended as the last child of mvarItemRoot, so the order
            ' of these style elements in the saved file follows the order in which the styles were
            ' first set.
            If mvarItemQuerySumsBottomStyle Is Nothing Then
                mvarItemQuerySumsBottomStyle = QueryDocument.CreateElement("QuerySumsBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsBottomStyle)
                Dim cdata As XmlCDataSection
                cdata = QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsBottomStyle.AppendChild(cdata)
                QueryDocument.Save(mvarItemFile)
            Else
                ' Even a blank Value produces a CDATA node here, so the next assignment takes the
                ' overwrite branch rather than appending a second section.
                If mvarItemQuerySumsBottomStyle.ChildNodes Is Nothing Or mvarItemQuerySumsBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cdata As XmlCDataSection
                    cdata = QueryDocument.CreateCDataSection(Value)
                    mvarItemQuerySumsBottomStyle.AppendChild(cdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQuerySumsBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection
                        cdata = mvarItemQuerySumsBottomStyle.ChildNodes(0)
                        ' Assigning Value replaces the whole CDATA text; nothing from the earlier
                        ' value is kept or merged.
                        cdata.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Style text under a "QuerySumsRightBottomStyle" element; reads and writes follow the same
    ''' rules as the rank and bottom sums styles.
    ''' </summary>
    Public Property QuerySumsRightBottomStyle() As String Implements IQueryTableStyle.QuerySumsRightBottomStyle
        Get
            Dim s As String = ""
            If mvarItemQuerySumsRightBottomStyle Is Nothing Then Return s
            If mvarItemQuerySumsRightBottomStyle.ChildNodes Is Nothing Then Return s
            If mvarItemQuerySumsRightBottomStyle.ChildNodes.Count <= 0 Then Return s
            If mvarItemQuerySumsRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim cdata As XmlCDataSection
                cdata = mvarItemQuerySumsRightBottomStyle.ChildNodes(0)
                ' Value is read untrimmed here and trimmed only at the return, so stored
                ' whitespace never leaves the getter.
                s = cdata.Value
            End If
            Return s.Trim
        End Get
        Set(ByVal Value As String)
            ' Element creation and CDATA insertion happen before Save, so the written file already
            ' holds the new text; if Save throws, the in-memory document keeps the change
            ' regardless.
            If mvarItemQuerySumsRightBottomStyle Is Nothing Then
                mvarItemQuerySumsRightBottomStyle = QueryDocument.CreateElement("QuerySumsRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightBottomStyle)
                Dim cdata As XmlCDataSection
                cdata = QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsRightBottomStyle.AppendChild(cdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQuerySumsRightBottomStyle.ChildNodes Is Nothing Or mvarItemQuerySumsRightBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cdata As XmlCDataSection
                    cdata = QueryDocument.CreateCDataSection(Value)
                    mvarItemQuerySumsRightBottomStyle.AppendChild(cdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    ' Only the first child is updated; any further CDATA or text nodes after it
                    ' remain in the document unchanged.
                    If mvarItemQuerySumsRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection
                        cdata = mvarItemQuerySumsRightBottomStyle.ChildNodes(0)
                        cdata.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If

                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Style text under a "QuerySumsRightStyle" element, with the same read and write rules as the
    ''' other sums styles.
    ''' </summary>
    Public Property QuerySumsRightStyle() As String Implements IQueryTableStyle.QuerySumsRightStyle
        Get
            Dim s As String = ""
            If mvarItemQuerySumsRightStyle Is Nothing Then Return s
            If mvarItemQuerySumsRightStyle.ChildNodes Is Nothing Then Return s
            If mvarItemQuerySumsRightStyle.ChildNodes.Count <= 0 Then Return s
            ' The node type is tested by its full name string; storing the text as another node
            ' class would require changing both this test and the matching test in the setter.
            If mvarItemQuerySumsRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim cdata As XmlCDataSection
                cdata = mvarItemQuerySumsRightStyle.ChildNodes(0)
                s = cdata.Value
            End If
            Return s.Trim
        End Get
        Set(ByVal Value As String)
            ' mvarItemRoot must already be set on the first assignment; when it is Nothing,
            ' AppendChild raises NullReferenceException and no save takes place.
            If mvarItemQuerySumsRightStyle Is Nothing Then
                mvarItemQuerySumsRightStyle = QueryDocument.CreateElement("QuerySumsRightStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightStyle)
                Dim cdata As XmlCDataSection
                cdata = QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsRightStyle.AppendChild(cdata)
                QueryDocument.Save(mvarItemFile)
            Else
                ' An existing element with no children gains a CDATA node here, and the field
                ' keeps pointing to that same element.
                If mvarItemQuerySumsRightStyle.ChildNodes Is Nothing Or mvarItemQuerySumsRightStyle.ChildNodes.Count <= 0 Then
                    Dim cdata As XmlCDataSection
                    cdata = QueryDocument.CreateCDataSection(Value)
                    mvarItemQuerySumsRightStyle.AppendChild(cdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQuerySumsRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection
                        cdata = mvarItemQuerySumsRightStyle.ChildNodes(0)
                        cdata.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Style text for table data cells; on first write its element is created under the shorter
    ''' name "DataStyle", not the property name.
    ''' </summary>
    Public Property QueryTableDataStyle() As String Implements IQueryTableStyle.QueryTableDataStyle
        Get
            Dim s As String = ""
            If mvarItemQueryTableDataStyle Is Nothing Then Return s
            If mvarItemQueryTableDataStyle.ChildNodes Is Nothing Then Return s
            If mvarItemQueryTableDataStyle.ChildNodes.Count <= 0 Then Return s
            ' Only a CDATA first child counts; an element such as <DataStyle>red</DataStyle> holds
            ' a text node and reads back as an empty string.
            If mvarItemQueryTableDataStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim cdata As XmlCDataSection
                cdata = mvarItemQueryTableDataStyle.ChildNodes(0)
                s = cdata.Value
            End If
            Return s.Trim
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableDataStyle Is Nothing Then
                ' Anything that looks this setting up by element name in the saved file has to use
                ' "DataStyle".
                mvarItemQueryTableDataStyle = QueryDocument.CreateElement("DataStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableDataStyle)
                Dim cdata As XmlCDataSection
                cdata = QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableDataStyle.AppendChild(cdata)
                QueryDocument.Save(mvarItemFile)
            Else
                ' Appending here makes the new CDATA the first and only child, which is the node
                ' both the getter and the next assignment will look at.
                If mvarItemQueryTableDataStyle.ChildNodes Is Nothing Or mvarItemQueryTableDataStyle.ChildNodes.Count <= 0 Then
                    Dim cdata As XmlCDataSection
                    cdata = QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableDataStyle.AppendChild(cdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryTableDataStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection
                        cdata = mvarItemQueryTableDataStyle.ChildNodes(0)
                        cdata.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Row header style text; its element is created as "TableRowHeaderStyle", without the "Query"
    ''' prefix the property name carries.
    ''' </summary>
    Public Property QueryTableRowHeaderStyle() As String Implements IQueryTableStyle.QueryTableRowHeaderStyle
        Get
            Dim s As String = ""
            If mvarItemQueryTableRowHeaderStyle Is Nothing Then Return s
            If mvarItemQueryTableRowHeaderStyle.ChildNodes Is Nothing Then Return s
            If mvarItemQueryTableRowHeaderStyle.ChildNodes.Count <= 0 Then Return s
            If mvarItemQueryTableRowHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim cdata As XmlCDataSection
                cdata = mvarItemQueryTableRowHeaderStyle.ChildNodes(0)
                s = cdata.Value
            End If
            ' Example: CDATA holding " font-weight:bold " returns "font-weight:bold".
            Return s.Trim
        End Get
        Set(ByVal Value As String)
            ' The created element goes under mvarItemRoot, alongside the elements the other style
            ' setters add there.
            If mvarItemQueryTableRowHeaderStyle Is Nothing Then
                mvarItemQueryTableRowHeaderStyle = QueryDocument.CreateElement("TableRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderStyle)
                Dim cdata As XmlCDataSection
                cdata = QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableRowHeaderStyle.AppendChild(cdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableRowHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableRowHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim cdata As XmlCDataSection
                    cdata = QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableRowHeaderStyle.AppendChild(cdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    ' Overwrite only when the first child is CDATA; a different first node leaves
                    ' the value unstored and the file unsaved.
                    If mvarItemQueryTableRowHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection
                        cdata = mvarItemQueryTableRowHeaderStyle.ChildNodes(0)
                        cdata.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Column header style text; its element is created as "TableColumnHeaderStyle".
    ''' </summary>
    Public Property QueryTableColumnHeaderStyle() As String Implements IQueryTableStyle.QueryTableColumnHeaderStyle
        Get
            Dim s As String = ""
            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then Return s
            If mvarItemQueryTableColumnHeaderStyle.ChildNodes Is Nothing Then Return s
            If mvarItemQueryTableColumnHeaderStyle.ChildNodes.Count <= 0 Then Return s
            ' The cast on the next line is reached only after this type check, so a non-CDATA node
            ' is never assigned to cdata.
            If mvarItemQueryTableColumnHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim cdata As XmlCDataSection
                cdata = mvarItemQueryTableColumnHeaderStyle.ChildNodes(0)
                s = cdata.Value
            End If
            Return s.Trim
        End Get
        Set(ByVal Value As String)
            ' Only the first assignment creates the element; from then on the cached field routes
            ' every set to one of the two inner branches.
            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then
                mvarItemQueryTableColumnHeaderStyle = QueryDocument.CreateElement("TableColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderStyle)
                Dim cdata As XmlCDataSection
                cdata = QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableColumnHeaderStyle.AppendChild(cdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableColumnHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableColumnHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim cdata As XmlCDataSection
                    cdata = QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableColumnHeaderStyle.AppendChild(cdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryTableColumnHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection
                        cdata = mvarItemQueryTableColumnHeaderStyle.ChildNodes(0)
                        cdata.Value = Value
                        ' Saved only from this branch or the empty-element branch, so each change
                        ' is written to the file once.
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Extra row header style text; its element is created as "TableExtraRowHeaderStyle".
    ''' </summary>
    Public Property QueryTableExtraRowHeaderStyle() As String Implements IQueryTableStyle.QueryTableExtraRowHeaderStyle
        Get
            Dim s As String = ""
            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then Return s
            If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes Is Nothing Then Return s
            If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Count <= 0 Then Return s
            If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim cdata As XmlCDataSection
                cdata = mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0)
                s = cdata.Value
            End If
            ' Trimmed here, as in every style getter, while the setter keeps Value unchanged.
            Return s.Trim
        End Get
        Set(ByVal Value As String)
            ' The element is appended to mvarItemRoot and not inserted at any particular position,
            ' so it follows any children the root already has.
            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
                mvarItemQueryTableExtraRowHeaderStyle = QueryDocument.CreateElement("TableExtraRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraRowHeaderStyle)
                Dim cdata As XmlCDataSection
                cdata = QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableExtraRowHeaderStyle.AppendChild(cdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim cdata As XmlCDataSection
                    cdata = QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableExtraRowHeaderStyle.AppendChild(cdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection
                        cdata = mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0)
                        cdata.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Extra column header style text; its element is created as "TableExtraColumnHeaderStyle".
    ''' </summary>
    Public Property QueryTableExtraColumnHeaderStyle() As String Implements IQueryTableStyle.QueryTableExtraColumnHeaderStyle
        Get
            Dim s As String = ""
            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then Return s
            If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes Is Nothing Then Return s
            If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Count <= 0 Then Return s
            If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                Dim cdata As XmlCDataSection
                cdata = mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0)
                s = cdata.Value
            End If
            ' Same trimming rule as the other style getters; the stored CDATA keeps any spaces it
            ' was given.
            Return s.Trim
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
                mvarItemQueryTableExtraColumnHeaderStyle = QueryDocument.CreateElement("TableExtraColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraColumnHeaderStyle)
                Dim cdata As XmlCDataSection
                cdata = QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(cdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim cdata As XmlCDataSection
                    cdata = QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(cdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    ' As in every style setter, a first child that is not CDATA leaves the element
                    ' unchanged and skips the save.
                    If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                        Dim cdata As XmlCDataSection
                        cdata = mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0)
                        cdata.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Display mode read from the "value" attribute of a "TableResultsDisplay" element; every
    ''' missing, blank or unmatched form of it gives ModeFlat, so the getter always yields a member
    ''' of the enum.
    ''' </summary>
    Public Property QueryTableResultsMode() As QueryContext.GridResultsModeEnum Implements IQueryDisplayMode.QueryTableResultsMode
        Get
            If mvarItemTableResultsDisplay Is Nothing Then
                Return QueryContext.GridResultsModeEnum.ModeFlat
            End If
            ' Only the first attribute is inspected: <TableResultsDisplay id="x"
            ' value="ModeGrid"/> reads as ModeFlat because Attributes(0) is named "id".
            If mvarItemTableResultsDisplay.Attributes.Count <= 0 Then
                Return QueryContext.GridResultsModeEnum.ModeFlat
            End If
            If mvarItemTableResultsDisplay.Attributes(0).Name <> "value" Then
                Return QueryContext.GridResultsModeEnum.ModeFlat
            Else
                If mvarItemTableResultsDisplay.Attributes(0).Value Is Nothing Then
                    Return QueryContext.GridResultsModeEnum.ModeFlat
                Else
                    ' The blank test uses trimmed text, but the Select below compares the raw
                    ' text, so " ModeGrid" passes this test and then falls to Case Else, giving
                    ' ModeFlat.
                    If mvarItemTableResultsDisplay.Attributes(0).Value.Trim = "" Then
                        Return QueryContext.GridResultsModeEnum.ModeFlat
                    Else
                        ' Each Case compares the stored text against a member's ToString result,
                        ' so the stored text has to be exactly that name to be recognised.
                        Select Case mvarItemTableResultsDisplay.Attributes(0).Value
                            Case QueryContext.GridResultsModeEnum.ModeFlat.ToString
                                Return QueryContext.GridResultsModeEnum.ModeFlat
                            Case QueryContext.GridResultsModeEnum.ModeMDXFlat.ToString
                                Return QueryContext.GridResultsModeEnum.ModeMDXFlat
                            Case QueryContext.GridResultsModeEnum.ModeMDXGrid.ToString
                                Return QueryContext.GridResultsModeEnum.ModeMDXGrid
                            ' Two names map to one result: stored ModeTree text reads back as
                            ' ModeHierarchical, and this getter never returns ModeTree itself.
                            Case QueryContext.GridResultsModeEnum.ModeHierarchical.ToString, QueryContext.GridResultsModeEnum.ModeTree.ToString
                                Return QueryContext.GridResultsModeEnum.ModeHierarchical
                            Case QueryContext.GridResultsModeEnum.ModeProfile.ToString
                                Return QueryContext.GridResultsModeEnum.ModeProfile
                            Case QueryContext.GridResultsModeEnum.ModeProfileGrid.ToString
                                Return QueryContext.GridResultsModeEnum.ModeProfileGrid
                            Case QueryContext.GridResultsModeEnum.ModeTable.ToString
                                Return QueryContext.GridResultsModeEnum.ModeTable
                            Case QueryContext.GridResultsModeEnum.ModeSummary.ToString
                                Return QueryContext.GridResultsModeEnum.ModeSummary
                            Case QueryContext.GridResultsModeEnum.ModeCubePlayerText.ToString
                                Return QueryContext.GridResultsModeEnum.ModeCubePlayerText
                            Case QueryContext.GridResultsModeEnum.ModeCubePlayerPivot.ToString
                                Return QueryContext.GridResultsModeEnum.ModeCubePlayerPivot
                            Case QueryContext.GridResultsModeEnum.ModeGridOld.ToString
                                Return QueryContext.GridResultsModeEnum.ModeGridOld
                            Case QueryContext.GridResultsModeEnum.ModeGrid.ToString
                                Return QueryContext.GridResultsModeEnum.ModeGrid
                            Case QueryContext.GridResultsModeEnum.ModeFlatOld.ToString
                                Return QueryContext.GridResultsModeEnum.ModeFlatOld
                            Case QueryContext.GridResultsModeEnum.ModeFlatOldWithLevels.ToString
                                Return QueryContext.GridResultsModeEnum.ModeFlatOldWithLevels
                            Case QueryContext.GridResultsModeEnum.ModeTreeOld.ToString
                                Return QueryContext.GridResultsModeEnum.ModeTreeOld
                            Case QueryContext.GridResultsModeEnum.ModeXML.ToString
                                Return QueryContext.GridResultsModeEnum.ModeXML
                            Case QueryContext.GridResultsModeEnum.ModeXMLOutput.ToString
                                Return QueryContext.GridResultsModeEnum.ModeXMLOutput
                            Case QueryContext.GridResultsModeEnum.ModeMiniGraphText.ToString
                                Return QueryContext.GridResultsModeEnum.ModeMiniGraphText
                            ' Any enum member without its own Case here reads back as ModeFlat
                            ' after a save and reload, so a new member needs a Case of its own.
                            Case Else
                                Return QueryContext.GridResultsModeEnum.ModeFlat
                        End Select
                    End If
                End If
            End If
        End Get
        Set(ByVal Value As QueryContext.GridResultsModeEnum)
            ' The element is created and appended only on the first set; later sets change only
            ' its attribute.
            If mvarItemTableResultsDisplay Is Nothing Then
                mvarItemTableResultsDisplay = QueryDocument.CreateElement("TableResultsDisplay")
                mvarItemRoot.AppendChild(mvarItemTableResultsDisplay)
            End If
            ' The member name is written (a table results mode under the table's own name), which is
            ' the text the getter matches. A number
            ' outside the enum is written as digits and reads back as ModeFlat. An existing
            ' "value" attribute is replaced in place, while a new one is added after any
            ' attributes already on the element.
            mvarItemTableResultsDisplay.SetAttribute("value", QueryContext.GridResultsModeNames.WrittenName(Value))
            ' The file is saved on every set, including when the mode written equals the one
            ' already stored.
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

End Class
