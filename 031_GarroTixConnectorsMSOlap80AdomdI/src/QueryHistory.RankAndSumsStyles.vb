' Exposes a group of table style strings for a query, each stored as CDATA text inside its own
' child element under the item's root XML element. Each property works with one cached element
' field. Its getter returns the first child of that element, trimmed, when that child is a CDATA
' section, and returns an empty string otherwise. Its setter creates the element on first write,
' appends it under mvarItemRoot, then adds or overwrites the CDATA child and saves the document at
' once. Writes need mvarItemRoot and the parent's QueryDocument to be loaded first, and every
' assignment triggers a full save of the document.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class QueryHistory
    Inherits BaseObject
    Implements IQueryStatistics
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements ILocalization

    ''' <summary>
    ''' Style kept in the QueryRankRightBottomStyle element. The getter trims but the setter stores
    ''' the value as given, so assigning " color:red " writes the spaces into the saved XML yet
    ''' reads back as "color:red".
    ''' </summary>
    Property QueryRankRightBottomStyle() As String Implements IQueryTableStyle.QueryRankRightBottomStyle
        Get
            ' An empty string is returned for every missing case, so a caller cannot tell an unset
            ' style from one that was set to blank or to whitespace only.
            Dim rtnVal As String = ""
            If (mvarItemQueryRankRightBottomStyle Is Nothing) Then Return rtnVal
            If (mvarItemQueryRankRightBottomStyle.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQueryRankRightBottomStyle.ChildNodes.Count <= 0) Then Return rtnVal
            ' Comparing the runtime type's full name accepts only a CDATA section. If the
            ' element's first child is a plain text node or an element, the getter returns an
            ' empty string even though text is present.
            If (mvarItemQueryRankRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQueryRankRightBottomStyle.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            ' First write: the field is still Nothing, so the element is created from the parent's
            ' QueryDocument, which it must belong to before it can be appended under mvarItemRoot.
            ' The field then caches it for later reads and writes.
            If (mvarItemQueryRankRightBottomStyle Is Nothing) Then
                mvarItemQueryRankRightBottomStyle = Parent.QueryDocument.CreateElement("QueryRankRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightBottomStyle)
                ' A CDATA section keeps characters such as < and & in the style text as written
                ' instead of escaping them as entities in the saved XML.
                Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankRightBottomStyle.AppendChild(xmlCDataSection1)
                ' Each change goes to disk right away by saving the whole parent document to
                ' Parent.ItemFile, so setting five styles in a row writes the document five times.
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                ' The element exists but has no children, for example after loading XML that held
                ' an empty QueryRankRightBottomStyle element, so only a new CDATA child is added.
                If (mvarItemQueryRankRightBottomStyle.ChildNodes Is Nothing) _
                    Or (mvarItemQueryRankRightBottomStyle.ChildNodes.Count <= 0) Then
                    Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryRankRightBottomStyle.AppendChild(xmlCDataSection1)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    ' Only a CDATA first child is overwritten. When the first child is another
                    ' node type this branch is skipped, and the assignment leaves both the element
                    ' and the saved document unchanged.
                    If (mvarItemQueryRankRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                        Dim oCData As XmlCDataSection = _
                            CType(mvarItemQueryRankRightBottomStyle.ChildNodes(0), XmlCDataSection)
                        ' Setting Value on the existing node keeps it in place, so any nodes after
                        ' it inside the element are left as they are.
                        oCData.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Style kept in the QueryRankRightStyle element. Reading and writing follow the same steps as
    ''' QueryRankRightBottomStyle: the value is trimmed only on read, and it is saved on every
    ''' write.
    ''' </summary>
    Property QueryRankRightStyle() As String Implements IQueryTableStyle.QueryRankRightStyle
        Get
            Dim rtnVal As String = ""
            If (mvarItemQueryRankRightStyle Is Nothing) Then Return rtnVal
            If (mvarItemQueryRankRightStyle.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQueryRankRightStyle.ChildNodes.Count <= 0) Then Return rtnVal
            ' As with the other style properties, a text node or an element as the first child
            ' reads as an empty string.
            If (mvarItemQueryRankRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQueryRankRightStyle.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            If (mvarItemQueryRankRightStyle Is Nothing) Then
                ' The element name written here is what later loads must find, so renaming it
                ' would orphan values already saved under QueryRankRightStyle.
                mvarItemQueryRankRightStyle = Parent.QueryDocument.CreateElement("QueryRankRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightStyle)
                Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankRightStyle.AppendChild(xmlCDataSection1)
                ' The save happens only after the CDATA child is attached, so the persisted
                ' element is never left empty by this branch.
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQueryRankRightStyle.ChildNodes Is Nothing) _
                    Or (mvarItemQueryRankRightStyle.ChildNodes.Count <= 0) Then
                    Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryRankRightStyle.AppendChild(xmlCDataSection1)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    ' When the first child is not CDATA, the new value is neither stored nor
                    ' saved.
                    If (mvarItemQueryRankRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                        Dim oCData As XmlCDataSection = _
                            CType(mvarItemQueryRankRightStyle.ChildNodes(0), XmlCDataSection)
                        oCData.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Style kept in the QuerySumsRightBottomStyle element, read back trimmed and written
    ''' untrimmed, with the parent document saved after each successful change.
    ''' </summary>
    Property QuerySumsRightBottomStyle() As String Implements IQueryTableStyle.QuerySumsRightBottomStyle
        Get
            Dim rtnVal As String = ""
            If (mvarItemQuerySumsRightBottomStyle Is Nothing) Then Return rtnVal
            If (mvarItemQuerySumsRightBottomStyle.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQuerySumsRightBottomStyle.ChildNodes.Count <= 0) Then Return rtnVal
            ' The check uses the exact type name, so a CDATA node is required for any text to be
            ' returned.
            If (mvarItemQuerySumsRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQuerySumsRightBottomStyle.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            If (mvarItemQuerySumsRightBottomStyle Is Nothing) Then
                ' The element is created lazily and appended as the last child of mvarItemRoot, so
                ' its position depends on the order in which properties are first assigned.
                mvarItemQuerySumsRightBottomStyle = Parent.QueryDocument.CreateElement("QuerySumsRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightBottomStyle)
                Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsRightBottomStyle.AppendChild(xmlCDataSection1)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQuerySumsRightBottomStyle.ChildNodes Is Nothing) _
                    Or (mvarItemQuerySumsRightBottomStyle.ChildNodes.Count <= 0) Then
                    ' An existing empty element gets its first CDATA child here. Otherwise the
                    ' same element would read as empty forever.
                    Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                    mvarItemQuerySumsRightBottomStyle.AppendChild(xmlCDataSection1)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If (mvarItemQuerySumsRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                        Dim oCData As XmlCDataSection = _
                            CType(mvarItemQuerySumsRightBottomStyle.ChildNodes(0), XmlCDataSection)
                        ' The CDATA node is updated in place and then saved. Assigning the same
                        ' text again still rewrites the document.
                        oCData.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Style kept in the QuerySumsBottomStyle element. It follows the same lazy create, append
    ''' CDATA or overwrite sequence as the other style properties.
    ''' </summary>
    Property QuerySumsBottomStyle() As String Implements IQueryTableStyle.QuerySumsBottomStyle
        Get
            Dim rtnVal As String = ""
            If (mvarItemQuerySumsBottomStyle Is Nothing) Then Return rtnVal
            If (mvarItemQuerySumsBottomStyle.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQuerySumsBottomStyle.ChildNodes.Count <= 0) Then Return rtnVal
            ' Anything other than a CDATA first child yields an empty string, not the node's text.
            If (mvarItemQuerySumsBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQuerySumsBottomStyle.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            If (mvarItemQuerySumsBottomStyle Is Nothing) Then
                ' The element name matches the property name. Existing saved documents rely on
                ' this exact spelling.
                mvarItemQuerySumsBottomStyle = Parent.QueryDocument.CreateElement("QuerySumsBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsBottomStyle)
                Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsBottomStyle.AppendChild(xmlCDataSection1)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQuerySumsBottomStyle.ChildNodes Is Nothing) _
                    Or (mvarItemQuerySumsBottomStyle.ChildNodes.Count <= 0) Then
                    ' Adding the CDATA child to an empty element keeps the getter's single-child
                    ' lookup valid for the next read.
                    Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                    mvarItemQuerySumsBottomStyle.AppendChild(xmlCDataSection1)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If (mvarItemQuerySumsBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                        Dim oCData As XmlCDataSection = _
                            CType(mvarItemQuerySumsBottomStyle.ChildNodes(0), XmlCDataSection)
                        ' A non-CDATA first child skips this update and the save, so the new style
                        ' is lost silently.
                        oCData.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Style kept in the QuerySumsRightStyle element. An unset or non-CDATA value reads as an empty
    ''' string, and each successful write saves the parent document.
    ''' </summary>
    Property QuerySumsRightStyle() As String Implements IQueryTableStyle.QuerySumsRightStyle
        Get
            Dim rtnVal As String = ""
            If (mvarItemQuerySumsRightStyle Is Nothing) Then Return rtnVal
            If (mvarItemQuerySumsRightStyle.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQuerySumsRightStyle.ChildNodes.Count <= 0) Then Return rtnVal
            ' Only the first child is examined; later CDATA siblings are ignored even when they
            ' hold text.
            If (mvarItemQuerySumsRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQuerySumsRightStyle.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            If (mvarItemQuerySumsRightStyle Is Nothing) Then
                ' Created from Parent.QueryDocument because nodes from another XmlDocument cannot
                ' be appended under mvarItemRoot without importing them first.
                mvarItemQuerySumsRightStyle = Parent.QueryDocument.CreateElement("QuerySumsRightStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightStyle)
                Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsRightStyle.AppendChild(xmlCDataSection1)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQuerySumsRightStyle.ChildNodes Is Nothing) _
                    Or (mvarItemQuerySumsRightStyle.ChildNodes.Count <= 0) Then
                    ' An empty element receives its CDATA child here, and then the whole document
                    ' is saved.
                    Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                    mvarItemQuerySumsRightStyle.AppendChild(xmlCDataSection1)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If (mvarItemQuerySumsRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                        Dim oCData As XmlCDataSection = _
                            CType(mvarItemQuerySumsRightStyle.ChildNodes(0), XmlCDataSection)
                        ' In-place overwrite. Trimming is left to the getter, so stored whitespace
                        ' stays in the XML.
                        oCData.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    
    
    
    ''' <summary>
    ''' Style kept in the QueryPercentInSetRightBottomStyle element, following the same read and
    ''' write rules as the rank and sums style properties above.
    ''' </summary>
    Property QueryPercentInSetRightBottomStyle() As String Implements IQueryTableStyle.QueryPercentInSetRightBottomStyle
        Get
            Dim rtnVal As String = ""
            If (mvarItemQueryPercentInSetRightBottomStyle Is Nothing) Then Return rtnVal
            If (mvarItemQueryPercentInSetRightBottomStyle.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQueryPercentInSetRightBottomStyle.ChildNodes.Count <= 0) Then Return rtnVal
            ' An exact CDATA type match is required. For example, an element holding plain text
            ' "x" reads as "".
            If (mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            If (mvarItemQueryPercentInSetRightBottomStyle Is Nothing) Then
                ' The first assignment creates this element and caches it in the field, so later
                ' writes skip creation and go straight to the child checks.
                mvarItemQueryPercentInSetRightBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSetRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightBottomStyle)
                Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetRightBottomStyle.AppendChild(xmlCDataSection1)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQueryPercentInSetRightBottomStyle.ChildNodes Is Nothing) _
                    Or (mvarItemQueryPercentInSetRightBottomStyle.ChildNodes.Count <= 0) Then
                    ' Reached when the element was loaded or created without children. The CDATA
                    ' child is appended and the document saved.
                    Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetRightBottomStyle.AppendChild(xmlCDataSection1)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If (mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                        Dim oCData As XmlCDataSection = _
                            CType(mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0), XmlCDataSection)
                        ' The value is replaced only when the first child is CDATA. In any other
                        ' case the document is not saved.
                        oCData.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Style kept in the QueryPercentInSetBottomStyle element. It is read back trimmed, and every
    ''' effective write saves the parent document to Parent.ItemFile.
    ''' </summary>
    Property QueryPercentInSetBottomStyle() As String Implements IQueryTableStyle.QueryPercentInSetBottomStyle
        Get
            Dim rtnVal As String = ""
            If (mvarItemQueryPercentInSetBottomStyle Is Nothing) Then Return rtnVal
            If (mvarItemQueryPercentInSetBottomStyle.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQueryPercentInSetBottomStyle.ChildNodes.Count <= 0) Then Return rtnVal
            ' Non-CDATA content in the first child is treated as unset and returns an empty
            ' string.
            If (mvarItemQueryPercentInSetBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQueryPercentInSetBottomStyle.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            If (mvarItemQueryPercentInSetBottomStyle Is Nothing) Then
                ' The element name must stay in step with whatever loads the document and fills
                ' the cached field, or saved values will not be found again.
                mvarItemQueryPercentInSetBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSetBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetBottomStyle)
                Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetBottomStyle.AppendChild(xmlCDataSection1)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQueryPercentInSetBottomStyle.ChildNodes Is Nothing) _
                    Or (mvarItemQueryPercentInSetBottomStyle.ChildNodes.Count <= 0) Then
                    ' An empty element gets a new CDATA child holding the untrimmed value.
                    Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetBottomStyle.AppendChild(xmlCDataSection1)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If (mvarItemQueryPercentInSetBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                        Dim oCData As XmlCDataSection = _
                            CType(mvarItemQueryPercentInSetBottomStyle.ChildNodes(0), XmlCDataSection)
                        ' Overwriting keeps the existing node, so the element never gains a second
                        ' CDATA child through this path.
                        oCData.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Style kept in the QueryPercentInSetRightStyle element. Reading and writing follow the same
    ''' pattern as the other style properties.
    ''' </summary>
    Property QueryPercentInSetRightStyle() As String Implements IQueryTableStyle.QueryPercentInSetRightStyle
        Get
            Dim rtnVal As String = ""
            If (mvarItemQueryPercentInSetRightStyle Is Nothing) Then Return rtnVal
            If (mvarItemQueryPercentInSetRightStyle.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQueryPercentInSetRightStyle.ChildNodes.Count <= 0) Then Return rtnVal
            ' Only a CDATA first child counts; text stored any other way reads as empty.
            If (mvarItemQueryPercentInSetRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQueryPercentInSetRightStyle.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            If (mvarItemQueryPercentInSetRightStyle Is Nothing) Then
                ' Created lazily under mvarItemRoot. If mvarItemRoot is Nothing, this first write
                ' fails before anything is saved.
                mvarItemQueryPercentInSetRightStyle = Parent.QueryDocument.CreateElement("QueryPercentInSetRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightStyle)
                Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetRightStyle.AppendChild(xmlCDataSection1)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQueryPercentInSetRightStyle.ChildNodes Is Nothing) _
                    Or (mvarItemQueryPercentInSetRightStyle.ChildNodes.Count <= 0) Then
                    ' An empty existing element is filled with a CDATA child, then saved.
                    Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetRightStyle.AppendChild(xmlCDataSection1)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If (mvarItemQueryPercentInSetRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                        Dim oCData As XmlCDataSection = _
                            CType(mvarItemQueryPercentInSetRightStyle.ChildNodes(0), XmlCDataSection)
                        ' An existing CDATA value is replaced and the document is saved. A
                        ' different first-child type leaves everything unchanged.
                        oCData.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Style kept in the QueryRankBottomStyle element, read back trimmed and saved to the parent's
    ''' item file on each effective write.
    ''' </summary>
    Property QueryRankBottomStyle() As String Implements IQueryTableStyle.QueryRankBottomStyle
        Get
            Dim rtnVal As String = ""
            If (mvarItemQueryRankBottomStyle Is Nothing) Then Return rtnVal
            If (mvarItemQueryRankBottomStyle.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQueryRankBottomStyle.ChildNodes.Count <= 0) Then Return rtnVal
            ' A first child that is not CDATA gives an empty result, the same as a missing
            ' element.
            If (mvarItemQueryRankBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQueryRankBottomStyle.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            If (mvarItemQueryRankBottomStyle Is Nothing) Then
                ' The element name equals the property name, and saved documents depend on that
                ' spelling.
                mvarItemQueryRankBottomStyle = Parent.QueryDocument.CreateElement("QueryRankBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankBottomStyle)
                Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankBottomStyle.AppendChild(xmlCDataSection1)
                Parent.QueryDocument.Save(Parent.ItemFile)
            Else
                If (mvarItemQueryRankBottomStyle.ChildNodes Is Nothing) _
                    Or (mvarItemQueryRankBottomStyle.ChildNodes.Count <= 0) Then
                    ' An element without children gains its CDATA child here, so the next read
                    ' returns the new value.
                    Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryRankBottomStyle.AppendChild(xmlCDataSection1)
                    Parent.QueryDocument.Save(Parent.ItemFile)
                Else
                    If (mvarItemQueryRankBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                        Dim oCData As XmlCDataSection = _
                            CType(mvarItemQueryRankBottomStyle.ChildNodes(0), XmlCDataSection)
                        ' The CDATA text is updated in place, and then the document is saved.
                        oCData.Value = Value
                        Parent.QueryDocument.Save(Parent.ItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Table style type, stored under an element named TableStyleType rather than after the
    ''' property. XML edited by hand or read elsewhere must use that element name. Reads follow the
    ''' same CDATA-only, trimmed rule as the style properties.
    ''' </summary>
    Property QueryStyleType_Table() As String Implements IQueryTableStyle.QueryStyleType_Table
        Get
            Dim rtnVal As String = ""
            If (mvarItemQueryStyleType_Table Is Nothing) Then Return rtnVal
            If (mvarItemQueryStyleType_Table.ChildNodes Is Nothing) Then Return rtnVal
            If (mvarItemQueryStyleType_Table.ChildNodes.Count <= 0) Then Return rtnVal
            ' An empty string means no style type has been stored, or the first child is not
            ' CDATA.
            If (mvarItemQueryStyleType_Table.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                Dim oCData As XmlCDataSection = _
                    CType(mvarItemQueryStyleType_Table.ChildNodes(0), XmlCDataSection)
                rtnVal = oCData.Value
            End If
            Return rtnVal.Trim
        End Get
        Set(ByVal Value As String)
            If (mvarItemQueryStyleType_Table Is Nothing) Then
                ' The stored element name differs from the property name. Renaming either side
                ' breaks the link to values already saved under TableStyleType.
                mvarItemQueryStyleType_Table = Parent.QueryDocument.CreateElement("TableStyleType")
                mvarItemRoot.AppendChild(mvarItemQueryStyleType_Table)
                Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryStyleType_Table.AppendChild(xmlCDataSection1)
                QueryDocument.Save(mvarItemFile)
            Else
                If (mvarItemQueryStyleType_Table.ChildNodes Is Nothing) _
                    Or (mvarItemQueryStyleType_Table.ChildNodes.Count <= 0) Then
                    ' An existing empty TableStyleType element gets its CDATA child here before
                    ' the save.
                    Dim xmlCDataSection1 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Value)
                    mvarItemQueryStyleType_Table.AppendChild(xmlCDataSection1)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If (mvarItemQueryStyleType_Table.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection") Then
                        Dim oCData As XmlCDataSection = _
                            CType(mvarItemQueryStyleType_Table.ChildNodes(0), XmlCDataSection)
                        ' Only a CDATA first child is overwritten. Any other first child leaves
                        ' the stored style type unchanged, and no save happens.
                        oCData.Value = Value
                        Parent.QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    
End Class
