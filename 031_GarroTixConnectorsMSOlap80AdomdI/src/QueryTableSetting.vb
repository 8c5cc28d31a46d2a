' Reads one QueryTableStyle element of a shared XML document, fills in built-in defaults, saves
' it, and then serves and updates its table style settings. The constructor keeps the document,
' root and file path. InitailiseDocument then checks the root, caches each recognised child
' element in a field, lets ReadQueryConfiguration append defaults for fields still Nothing, and
' saves. Style properties use the first CDATA child of their cached element, while display mode,
' results layout and header lengths use a "value" attribute. Style, mode and length setters edit
' the cached node in place and, when they change it, save the whole document through
' QueryDocument.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

''' <summary>
''' Wraps one QueryTableStyle element of a shared settings document. Each known child element is
''' cached in a field and exposed as a property. Styles are held as CDATA text, while the
''' display mode, results layout and header lengths are held in "value" attributes. Every setter
''' writes the whole document to disk at once.
''' </summary>
Public Class QueryTableSetting
    Inherits BaseObject
    Implements IQueryTableStyle
    Implements IQueryDisplayMode

    ''' <summary>
    ''' The document that owns mvarItemRoot. All new elements are created from it, so the root
    ''' must belong to this same document for AppendChild to succeed.
    ''' </summary>
    Dim mvarQueryDocument As Garrotix.Orion.Core.CubePlayerXmlDocument
    ''' <summary>
    ''' The QueryTableStyle element this instance wraps. Every cached child field below points at a
    ''' direct child of it, every default and every newly created element is appended to it, and the
    ''' ItemName setter writes its name attribute. It is stored as given and never replaced after
    ''' construction.
    ''' </summary>
    Dim mvarItemRoot As System.Xml.XmlElement

    ''' <summary>
    ''' Set only after a successful load and save of an entry named Default in any case.
    ''' </summary>
    Dim mvarIsDefault As Boolean

    'Table
    Dim mvarItemTableDisplayMode As System.Xml.XmlElement
    ''' <summary>
    ''' Each field below holds one child of the root, matched by element name during load.
    ''' Nothing means the element was neither in the file nor created.
    ''' </summary>
    Dim mvarItemTableResultsDisplay As System.Xml.XmlElement
    ''' <summary>
    ''' Row and column header styles. Both are read from CDATA and both receive defaults with the
    ''' same font and background, so the two headers look alike until one of them is assigned.
    ''' </summary>
    Dim mvarItemQueryTableRowHeaderStyle As System.Xml.XmlElement
    Dim mvarItemQueryTableColumnHeaderStyle As System.Xml.XmlElement
    Dim mvarItemQueryTableExtraRowHeaderStyle As System.Xml.XmlElement
    Dim mvarItemQueryTableExtraColumnHeaderStyle As System.Xml.XmlElement
    Dim mvarItemQueryTableDataStyle As System.Xml.XmlElement
    Dim mvarItemQueryTableEmptyAreaStyle As System.Xml.XmlElement
    ''' <summary>
    ''' Sums, percent in set, percent in series, average, rank and difference each have three
    ''' fields: Right, Bottom and RightBottom. Each field has its own element name, property and
    ''' default block, so adding a fourth variant means touching the load loop,
    ''' ReadQueryConfiguration and a new property.
    ''' </summary>
    Dim mvarItemQuerySumsRightStyle As System.Xml.XmlElement
    Dim mvarItemQuerySumsBottomStyle As System.Xml.XmlElement
    Dim mvarItemQuerySumsRightBottomStyle As System.Xml.XmlElement
    ''' <summary>
    ''' Percent-in-set triple. The element names match the field names without the mvarItem prefix,
    ''' so the loop, the defaults and the setters all use the same strings.
    ''' </summary>
    Dim mvarItemQueryPercentInSetRightStyle As System.Xml.XmlElement
    Dim mvarItemQueryPercentInSetBottomStyle As System.Xml.XmlElement
    Dim mvarItemQueryPercentInSetRightBottomStyle As System.Xml.XmlElement
    ''' <summary>
    ''' Percent-in-series triple, set up exactly like the percent-in-set one, each with its own
    ''' element and default.
    ''' </summary>
    Dim mvarItemQueryPercentInSeriesRightStyle As System.Xml.XmlElement
    Dim mvarItemQueryPercentInSeriesBottomStyle As System.Xml.XmlElement
    Dim mvarItemQueryPercentInSeriesRightBottomStyle As System.Xml.XmlElement
    ''' <summary>
    ''' Max and Min have no Right or Bottom variants. Each is a single element with a default colour
    ''' of its own.
    ''' </summary>
    Dim mvarItemQueryMaxStyle As System.Xml.XmlElement
    Dim mvarItemQueryMinStyle As System.Xml.XmlElement
    ''' <summary>
    ''' Average triple. The getters and setters of these three fields are the template that the
    ''' remaining style properties repeat.
    ''' </summary>
    Dim mvarItemQueryAverageRightStyle As System.Xml.XmlElement
    Dim mvarItemQueryAverageBottomStyle As System.Xml.XmlElement
    Dim mvarItemQueryAverageRightBottomStyle As System.Xml.XmlElement
    ''' <summary>
    ''' Rank triple. As with the other triples, RightBottom starts out with the same text as Right.
    ''' </summary>
    Dim mvarItemQueryRankRightStyle As System.Xml.XmlElement
    Dim mvarItemQueryRankBottomStyle As System.Xml.XmlElement
    Dim mvarItemQueryRankRightBottomStyle As System.Xml.XmlElement
    ''' <summary>
    ''' Difference triple, the last of the positional groups before the subtotal style.
    ''' </summary>
    Dim mvarItemQueryDifferenceRightStyle As System.Xml.XmlElement
    Dim mvarItemQueryDifferenceBottomStyle As System.Xml.XmlElement
    Dim mvarItemQueryDifferenceRightBottomStyle As System.Xml.XmlElement
    ''' <summary>
    ''' Subtotal style. It has a single element, like Max and Min, but its default is neither bold
    ''' nor a shared string.
    ''' </summary>
    Dim mvarItemQuerySubtotalStyle As System.Xml.XmlElement

    ''' <summary>
    ''' These two lengths are kept in a "value" attribute, not in CDATA.
    ''' </summary>
    Dim mvarItemQueryTableRowHeaderLength As System.Xml.XmlElement
    ''' <summary>
    ''' Same storage scheme as the row header length. The getter reads the first attribute as an
    ''' Integer, and ReadQueryConfiguration writes "0" when the element is missing.
    ''' </summary>
    Dim mvarItemQueryTableColumnHeaderLength As System.Xml.XmlElement
    ''' <summary>
    ''' Caches the TableStyleType element. No default is ever created for it, so after a load it is
    ''' Nothing unless the file already held that element. Its getter then returns "" until the
    ''' setter creates it.
    ''' </summary>
    Dim mvarItemQueryStyleType_Table As System.Xml.XmlElement

    ''' <summary>
    ''' Construction performs the whole load: validation, defaults and a save to the file. It
    ''' does not throw for a bad or unwritable entry; failure shows only as mvarIsValidDocument
    ''' being False. The ByRef arguments are only read, never reassigned.
    ''' </summary>
    Sub New(ByRef MyQueryDocument As Garrotix.Orion.Core.CubePlayerXmlDocument,
            ByRef MyItemRoot As System.Xml.XmlElement, ByRef MyItemFile As String)
        ' Assigned before InitailiseDocument runs because ReadQueryConfiguration builds every
        ' default element from this document. If it were set afterwards, CreateElement would be
        ' called on Nothing and the outer Catch would hide the failure.
        mvarQueryDocument = MyQueryDocument
        ' If this is Nothing, initialisation returns at its first check, no field is cached, and
        ' each getter returns its fallback. Setters that append to the root or use a cached
        ' element would then raise NullReferenceException.
        mvarItemRoot = MyItemRoot
        ' Every property setter saves to this path. Initialisation saves through ItemFile
        ' instead.
        mvarItemFile = MyItemFile


        ' All validation, default filling and saving happen inside construction. Creating an
        ' instance can therefore write the settings file to disk, even when nothing in the entry
        ' changed.
        InitailiseDocument()
    End Sub


    ''' <summary>
    ''' The checks run in order: root present, named QueryTableStyle, has attributes, first
    ''' attribute is name, name not blank. A failed check returns at once with the entry invalid and
    ''' the document untouched. A passing entry is cleared if it is named CubePlayer, loaded into
    ''' the fields, completed with defaults and saved. Exceptions raised anywhere in this sequence
    ''' end up in the outer Catch.
    ''' </summary>
    Private Sub InitailiseDocument()
        Try
            ' Cleared first so that every early exit and every caught exception leaves the
            ' entry marked invalid. It becomes True only after the file has been saved.
            mvarIsValidDocument = False
            ' A missing root exits before the document is touched. No child field is assigned, so
            ' every style getter returns "" and the mode and length getters return their
            ' fallbacks.
            If mvarItemRoot Is Nothing Then Exit Sub
            ' The element-name test is exact and case-sensitive, so a root named queryTableStyle
            ' is rejected and its file is not saved by this load.
            If Not mvarItemRoot.Name = "QueryTableStyle" Then Exit Sub
            ' This guard makes the Attributes(0) lookup below valid. A root that has only child
            ' elements and no attributes is rejected.
            If mvarItemRoot.Attributes.Count <= 0 Then Exit Sub
            ' The name must be the first attribute, not merely present. A root whose first
            ' attribute is anything else is rejected, even if it has a name attribute further
            ' on.
            If Not mvarItemRoot.Attributes(0).Name.Equals("name") Then Exit Sub
            ' Read by name after the first-attribute test has passed, so this is that same
            ' attribute. The value is stored untrimmed. A name of " Default " passes the blank
            ' check, but its upper-case form " DEFAULT " does not equal "DEFAULT", so IsDefault
            ' stays False for it.
            mvarItemName = mvarItemRoot.Attributes("name").Value
            ' A blank or whitespace-only name rejects the entry before anything in the
            ' document changes, so a rejected entry is never saved.
            If mvarItemName.Trim().Equals("") Then Exit Sub

            ' The comparison ignores case, so "CubePlayer" and "cubeplayer" match too.
            ' Clearing the content makes the next test see no children, so this entry is
            ' rebuilt from the built-in defaults on every load and any edits saved to it are
            ' lost.
            If mvarItemName.ToUpper().Equals("CUBEPLAYER") Then
                ' Assigning an empty InnerXml removes every child node, including comments and
                ' text. No child field has been assigned yet at this point, so the following steps
                ' see only the defaults that ReadQueryConfiguration appends.
                mvarItemRoot.InnerXml = ""
            End If

            'Okey valid document ..
            If mvarItemRoot.ChildNodes.Count <= 0 Then 'New document  ?
                ' On an empty root all defaults are appended here. The loop below then finds
                ' those same new elements and assigns them to the fields again, which changes
                ' nothing.
                ReadQueryConfiguration()
            End If


            ' Holds the name of the current child. Matching below is exact and case-sensitive, so
            ' a child named dataStyle is ignored and a second, default DataStyle element is
            ' appended beside it.
            Dim CName As String
            'ReadQueryConfiguration zaten kontol yapıyor tekrardan izin vermeye gerek yok
            'Okuma yapılacak ..
            For Each CNode As System.Xml.XmlNode In mvarItemRoot.ChildNodes
                ' Comments, text and CDATA directly under the root fail this cast and are skipped,
                ' so only elements can fill a field.
                Dim CItem As System.Xml.XmlElement = TryCast(CNode, System.Xml.XmlElement)
                If CItem Is Nothing Then Continue For
                CName = CItem.Name
                ' Each branch stores a reference to the element inside the document. Later setters
                ' therefore change the node the document holds, and the next save writes those
                ' changes.
                If CName = "TableDisplayMode" Then
                    mvarItemTableDisplayMode = CItem
                ElseIf CName = "TableResultsDisplay" Then
                    mvarItemTableResultsDisplay = CItem
                ElseIf CName = "TableRowHeaderStyle" Then
                    mvarItemQueryTableRowHeaderStyle = CItem
                ElseIf CName = "TableColumnHeaderStyle" Then
                    mvarItemQueryTableColumnHeaderStyle = CItem
                ElseIf CName = "TableExtraRowHeaderStyle" Then
                    mvarItemQueryTableExtraRowHeaderStyle = CItem

                ElseIf CName = "TableExtraColumnHeaderStyle" Then
                    mvarItemQueryTableExtraColumnHeaderStyle = CItem

                ElseIf CName = "DataStyle" Then
                    ' Element names in the file do not all follow the property names. DataStyle
                    ' belongs to QueryTableDataStyle, and the branches below use the file names.
                    mvarItemQueryTableDataStyle = CItem
                ElseIf CName = "EmptyArea" Then
                    ' EmptyArea belongs to QueryTableEmptyAreaStyle. Renaming it here alone would
                    ' leave the existing element unmatched and add a fresh default at every load.
                    mvarItemQueryTableEmptyAreaStyle = CItem

                ElseIf CName = "QuerySumsRightStyle" Then
                    mvarItemQuerySumsRightStyle = CItem
                ElseIf CName = "QuerySumsBottomStyle" Then
                    mvarItemQuerySumsBottomStyle = CItem
                ElseIf CName = "QuerySumsRightBottomStyle" Then
                    mvarItemQuerySumsRightBottomStyle = CItem

                ElseIf CName = "QueryPercentInSetRightStyle" Then
                    mvarItemQueryPercentInSetRightStyle = CItem
                ElseIf CName = "QueryPercentInSetBottomStyle" Then
                    mvarItemQueryPercentInSetBottomStyle = CItem
                ElseIf CName = "QueryPercentInSetRightBottomStyle" Then
                    mvarItemQueryPercentInSetRightBottomStyle = CItem

                ElseIf CName = "QueryPercentInSeriesRightStyle" Then
                    mvarItemQueryPercentInSeriesRightStyle = CItem
                ElseIf CName = "QueryPercentInSeriesBottomStyle" Then
                    mvarItemQueryPercentInSeriesBottomStyle = CItem
                ElseIf CName = "QueryPercentInSeriesRightBottomStyle" Then
                    mvarItemQueryPercentInSeriesRightBottomStyle = CItem

                ElseIf CName = "QueryMaxStyle" Then
                    mvarItemQueryMaxStyle = CItem
                ElseIf CName = "QueryMinStyle" Then
                    mvarItemQueryMinStyle = CItem

                ElseIf CName = "QueryAverageRightStyle" Then
                    mvarItemQueryAverageRightStyle = CItem
                ElseIf CName = "QueryAverageBottomStyle" Then
                    mvarItemQueryAverageBottomStyle = CItem
                ElseIf CName = "QueryAverageRightBottomStyle" Then
                    mvarItemQueryAverageRightBottomStyle = CItem

                ElseIf CName = "QueryRankRightStyle" Then
                    mvarItemQueryRankRightStyle = CItem
                ElseIf CName = "QueryRankBottomStyle" Then
                    mvarItemQueryRankBottomStyle = CItem
                ElseIf CName = "QueryRankRightBottomStyle" Then
                    mvarItemQueryRankRightBottomStyle = CItem

                ElseIf CName = "QueryDifferenceRightStyle" Then
                    mvarItemQueryDifferenceRightStyle = CItem
                ElseIf CName = "QueryDifferenceBottomStyle" Then
                    mvarItemQueryDifferenceBottomStyle = CItem
                ElseIf CName = "QueryDifferenceRightBottomStyle" Then
                    mvarItemQueryDifferenceRightBottomStyle = CItem
                ElseIf CName = "QuerySubtotalStyle" Then
                    mvarItemQuerySubtotalStyle = CItem

                ElseIf CName = "TableRowHeaderLength" Then
                    ' The two length elements are matched like the styles, but their properties
                    ' read a value attribute instead of a CDATA child.
                    mvarItemQueryTableRowHeaderLength = CItem
                ElseIf CName = "TableColumnHeaderLength" Then
                    mvarItemQueryTableColumnHeaderLength = CItem
                ElseIf CName = "TableStyleType" Then
                    ' TableStyleType is the one name matched here for which ReadQueryConfiguration
                    ' has no default block.
                    mvarItemQueryStyleType_Table = CItem

                End If
            Next
            'ReadQueryConfiguration yaptığımız şey önceden boş olan alanlara default değerleri set etmek
            'Bir sonraki sefer bu Exml doc okunduğunda okunamayan element olmadığı için default jml değerler atanmış olucak
            'bu şekilde formatlama işlemi yapılmış oluyor daha genel bir hale getiriliyor
            'ayrıca default jml değerlerde eksik olduğundan bu işlemin yapılması gerekti bunun için yapıldı metod sadece default değerler var olan elementlere verilmediği için
            'okuma yazma sırasında tekrardan metodu çalıştırdık bu bir trick yape sayilir
            ReadQueryConfiguration()
            'Ok Formatlama veya yeni oluşturma işlemi bitmiş olmalı
            'Dokumaniı kayıt edelim .. ve readonly özelliğini kapatalım ..
            Try
                ' Resets all file attributes, not only read-only, so that Save can overwrite a
                ' file marked read-only. A failure here is ignored, for example when the file
                ' does not exist yet, and Save is still attempted.
                System.IO.File.SetAttributes(ItemFile, IO.FileAttributes.Normal)
            Catch ex As Exception
            End Try
            ' Writes the whole document on every load, whether or not anything was added. If
            ' saving fails, the Catch leaves the entry invalid and IsDefault False, although
            ' the defaults were already added in memory.
            QueryDocument.Save(ItemFile)
            'Document kullanıma hazır ya da hazır haline geitirilmiş  ..
            mvarIsValidDocument = True
            'Default' suz .. çünkü default olmayanlar diğer thread zaten default oluyor
            If mvarItemName.ToUpper().Equals("DEFAULT") Then mvarIsDefault = True
        Catch ex As Exception

        End Try
    End Sub
    'Metod important readonly
    Private Sub ReadQueryConfiguration()
        ' Appends a default child for every field that is still Nothing and leaves existing
        ' elements and their contents untouched. An element that is present but empty does not
        ' receive a default. New elements go after the existing children. Style defaults are
        ' single CDATA sections of "Key:Value;" pairs, and the style getters read only that
        ' first CDATA child. Nothing is saved here; the caller saves. An exception stops the
        ' method at that point: the remaining fields stay Nothing, the Catch hides the error,
        ' and the caller still saves what was added. If the root belongs to a different
        ' XmlDocument than mvarQueryDocument, the first AppendChild throws and no defaults are
        ' added.
        Try

            'BaseElements

            'Table
            If mvarItemTableDisplayMode Is Nothing Then
                ' The display mode default is an element with only a value attribute and no
                ' children, unlike the style defaults, which carry a CDATA child.
                mvarItemTableDisplayMode = mvarQueryDocument.CreateElement("TableDisplayMode")
                ' This value and the fallback in QueryDisplayMode are both NamePlusSize. Keep
                ' them equal, or a new file and an unreadable one will display differently.
                mvarItemTableDisplayMode.SetAttribute("value", DisplayModeEnum.NamePlusSize.ToString)
                ' Here the attribute is set before the element is appended, while the style blocks
                ' append first and add the CDATA afterwards. Both orders give the same XML once
                ' the document is saved.
                mvarItemRoot.AppendChild(mvarItemTableDisplayMode)
            End If
            ' The results layout default, like the display mode, is stored as an enum name in a
            ' value attribute, so the getter can compare it as text.
            If mvarItemTableResultsDisplay Is Nothing Then
                mvarItemTableResultsDisplay = mvarQueryDocument.CreateElement("TableResultsDisplay")
                ' This is the same value as every fallback in QueryTableResultsMode. Keep them
                ' equal.
                mvarItemTableResultsDisplay.SetAttribute("value", GridResultsModeEnum.GridMeasureSelectedOnRightAndBottom.ToString)

                ' Appended after the display mode, so a brand-new entry lists its children in the
                ' order of these blocks.
                mvarItemRoot.AppendChild(mvarItemTableResultsDisplay)
            End If

            ' Reused for each default below; every block assigns it before use.
            Dim cCdata As XmlCDataSection

            ' Each style block below creates the element, appends it to the root and then gives it
            ' exactly one CDATA child. The getter's first-child test therefore finds the default.
            If mvarItemQueryTableRowHeaderStyle Is Nothing Then
                mvarItemQueryTableRowHeaderStyle = mvarQueryDocument.CreateElement("TableRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderStyle)
                ' The row and column header defaults share font and colours and differ only in
                ' TextAlign: CenterCenter here, LeftCenter for columns.
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world;BackColor:175, 197, 254;ForeColor:ControlText;TextAlign:CenterCenter;")
                ' The CDATA must be the element's first child. A node placed before it would make
                ' the getter return "" and the setter ignore assignments.
                mvarItemQueryTableRowHeaderStyle.AppendChild(cCdata)
            End If

            ' Built the same way as the row header; only the element name and the alignment value
            ' differ.
            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then
                mvarItemQueryTableColumnHeaderStyle = mvarQueryDocument.CreateElement("TableColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world;BackColor:175, 197, 254;ForeColor:ControlText;TextAlign:LeftCenter;")
                mvarItemQueryTableColumnHeaderStyle.AppendChild(cCdata)
            End If


            ' The extra row header default uses a yellow background with black text, unlike the
            ' plain header defaults above.
            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
                mvarItemQueryTableExtraRowHeaderStyle = mvarQueryDocument.CreateElement("TableExtraRowHeaderStyle")

                mvarItemRoot.AppendChild(mvarItemQueryTableExtraRowHeaderStyle)

                ' Only the extra header and empty-area defaults carry a Border entry. The
                ' extra column header also sets Trimming and WordWrap.
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world;BackColor:Yellow;ForeColor:Black;TextAlign:CenterCenter;Border:Flat,1,ControlDark,Both;")
                mvarItemQueryTableExtraRowHeaderStyle.AppendChild(cCdata)
            End If
            ' The extra column header default has the same Border entry as the extra row header,
            ' together with its own SteelBlue background and white text.
            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
                mvarItemQueryTableExtraColumnHeaderStyle = mvarQueryDocument.CreateElement("TableExtraColumnHeaderStyle")

                mvarItemRoot.AppendChild(mvarItemQueryTableExtraColumnHeaderStyle)

                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world;BackColor:SteelBlue;ForeColor:White;TextAlign:LeftCenter;Trimming:None;WordWrap:True;Border:Flat,1,ControlDark,Both;")
                mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(cCdata)
            End If


            ' The data cell default is right-aligned on a white background with a regular font.
            ' Numeric cells therefore start out right-aligned, unlike the headers.
            If mvarItemQueryTableDataStyle Is Nothing Then
                mvarItemQueryTableDataStyle = mvarQueryDocument.CreateElement("DataStyle")

                mvarItemRoot.AppendChild(mvarItemQueryTableDataStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world;BackColor:White;ForeColor:ControlText;TextAlign:RightCenter;")
                mvarItemQueryTableDataStyle.AppendChild(cCdata)
            End If

            ' The empty area default is the only one whose Border colour is ControlDarkDark; the
            ' two extra headers use ControlDark.
            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then
                mvarItemQueryTableEmptyAreaStyle = mvarQueryDocument.CreateElement("EmptyArea")

                mvarItemRoot.AppendChild(mvarItemQueryTableEmptyAreaStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world;BackColor:214, 224, 254;ForeColor:ControlText;TextAlign:CenterCenter;Border:Flat,1,ControlDarkDark,Both;")
                mvarItemQueryTableEmptyAreaStyle.AppendChild(cCdata)
            End If

            ' The sums defaults open the positional groups. The blocks from here to the difference
            ' group repeat one pattern, with only the field, the element name and the Right or
            ' Bottom string changing.
            If mvarItemQuerySumsRightStyle Is Nothing Then
                mvarItemQuerySumsRightStyle = mvarQueryDocument.CreateElement("QuerySumsRightStyle")

                mvarItemRoot.AppendChild(mvarItemQuerySumsRightStyle)

                ' For sums, percent in set, percent in series, average, rank and difference,
                ' the Right and RightBottom defaults use this same string and the Bottom
                ' default uses a second one. QueryMaxStyle, QueryMinStyle and
                ' QuerySubtotalStyle each have their own string.
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQuerySumsRightStyle.AppendChild(cCdata)
            End If


            ' The shared Bottom string is bold black text on yellow, right-aligned. Every Bottom
            ' element below receives the same text.
            If mvarItemQuerySumsBottomStyle Is Nothing Then
                mvarItemQuerySumsBottomStyle = mvarQueryDocument.CreateElement("QuerySumsBottomStyle")

                mvarItemRoot.AppendChild(mvarItemQuerySumsBottomStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:Yellow;ForeColor:Black;TextAlign:RightCenter;")
                mvarItemQuerySumsBottomStyle.AppendChild(cCdata)
            End If

            ' RightBottom copies the Right string exactly, so a corner total starts out looking
            ' like the right-hand totals.
            If mvarItemQuerySumsRightBottomStyle Is Nothing Then
                mvarItemQuerySumsRightBottomStyle = mvarQueryDocument.CreateElement("QuerySumsRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightBottomStyle)

                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQuerySumsRightBottomStyle.AppendChild(cCdata)
            End If


            ' The percent-in-set group follows the sums pattern: Right and RightBottom get
            ' SteelBlue with white text, and Bottom gets yellow with black text.
            If mvarItemQueryPercentInSetRightStyle Is Nothing Then
                mvarItemQueryPercentInSetRightStyle = mvarQueryDocument.CreateElement("QueryPercentInSetRightStyle")

                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryPercentInSetRightStyle.AppendChild(cCdata)
            End If

            ' Bottom variant of percent in set, with the same text as QuerySumsBottomStyle's
            ' default.
            If mvarItemQueryPercentInSetBottomStyle Is Nothing Then
                mvarItemQueryPercentInSetBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSetBottomStyle")

                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetBottomStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:Yellow;ForeColor:Black;TextAlign:RightCenter;")
                mvarItemQueryPercentInSetBottomStyle.AppendChild(cCdata)
            End If

            ' RightBottom variant of percent in set, with the same text as the Right variant.
            If mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
                mvarItemQueryPercentInSetRightBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSetRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightBottomStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryPercentInSetRightBottomStyle.AppendChild(cCdata)
            End If


            ' The percent-in-series group repeats the same three strings in the same Right,
            ' Bottom, RightBottom order.
            If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
                mvarItemQueryPercentInSeriesRightStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryPercentInSeriesRightStyle.AppendChild(cCdata)
            End If

            ' Bottom variant of percent in series, carrying the shared Bottom string.
            If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
                mvarItemQueryPercentInSeriesBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesBottomStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:Yellow;ForeColor:Black;TextAlign:RightCenter;")
                mvarItemQueryPercentInSeriesBottomStyle.AppendChild(cCdata)
            End If

            ' RightBottom variant of percent in series, carrying the shared Right string.
            If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
                mvarItemQueryPercentInSeriesRightBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightBottomStyle)

                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(cCdata)
            End If


            ' The Max default has a red background with white bold text, a string used by no other
            ' element.
            If mvarItemQueryMaxStyle Is Nothing Then
                mvarItemQueryMaxStyle = mvarQueryDocument.CreateElement("QueryMaxStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMaxStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:Red;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryMaxStyle.AppendChild(cCdata)
            End If


            ' The Min default is the same as the Max one except for a blue background, so the two
            ' extremes differ only in colour.
            If mvarItemQueryMinStyle Is Nothing Then
                mvarItemQueryMinStyle = mvarQueryDocument.CreateElement("QueryMinStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMinStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:Blue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryMinStyle.AppendChild(cCdata)
            End If

            ' The average group again uses the shared Right, Bottom and Right strings.
            If mvarItemQueryAverageRightStyle Is Nothing Then
                mvarItemQueryAverageRightStyle = mvarQueryDocument.CreateElement("QueryAverageRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageRightStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryAverageRightStyle.AppendChild(cCdata)
            End If

            ' Bottom variant of average, carrying the shared Bottom string.
            If mvarItemQueryAverageBottomStyle Is Nothing Then
                mvarItemQueryAverageBottomStyle = mvarQueryDocument.CreateElement("QueryAverageBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageBottomStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:Yellow;ForeColor:Black;TextAlign:RightCenter;")
                mvarItemQueryAverageBottomStyle.AppendChild(cCdata)
            End If

            ' RightBottom variant of average, carrying the shared Right string.
            If mvarItemQueryAverageRightBottomStyle Is Nothing Then
                mvarItemQueryAverageRightBottomStyle = mvarQueryDocument.CreateElement("QueryAverageRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageRightBottomStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryAverageRightBottomStyle.AppendChild(cCdata)
            End If


            ' The rank group uses the same three-string pattern as the sums.
            If mvarItemQueryRankRightStyle Is Nothing Then
                mvarItemQueryRankRightStyle = mvarQueryDocument.CreateElement("QueryRankRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryRankRightStyle.AppendChild(cCdata)
            End If

            ' Bottom variant of rank, carrying the shared Bottom string.
            If mvarItemQueryRankBottomStyle Is Nothing Then
                mvarItemQueryRankBottomStyle = mvarQueryDocument.CreateElement("QueryRankBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankBottomStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:Yellow;ForeColor:Black;TextAlign:RightCenter;")
                mvarItemQueryRankBottomStyle.AppendChild(cCdata)
            End If


            ' RightBottom variant of rank, carrying the shared Right string.
            If mvarItemQueryRankRightBottomStyle Is Nothing Then
                mvarItemQueryRankRightBottomStyle = mvarQueryDocument.CreateElement("QueryRankRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightBottomStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryRankRightBottomStyle.AppendChild(cCdata)
            End If

            ' The difference group is the last of the positional triples and follows the same
            ' pattern.
            If mvarItemQueryDifferenceRightStyle Is Nothing Then
                mvarItemQueryDifferenceRightStyle = mvarQueryDocument.CreateElement("QueryDifferenceRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryDifferenceRightStyle.AppendChild(cCdata)
            End If

            ' Bottom variant of difference, carrying the shared Bottom string.
            If mvarItemQueryDifferenceBottomStyle Is Nothing Then
                mvarItemQueryDifferenceBottomStyle = mvarQueryDocument.CreateElement("QueryDifferenceBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceBottomStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:Yellow;ForeColor:Black;TextAlign:RightCenter;")
                mvarItemQueryDifferenceBottomStyle.AppendChild(cCdata)
            End If

            ' RightBottom variant of difference, carrying the shared Right string.
            If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
                mvarItemQueryDifferenceRightBottomStyle = mvarQueryDocument.CreateElement("QueryDifferenceRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightBottomStyle)
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world, style=Bold;BackColor:SteelBlue;ForeColor:White;TextAlign:RightCenter;")
                mvarItemQueryDifferenceRightBottomStyle.AppendChild(cCdata)
            End If

            ' The subtotal default is left-aligned on a Honeydew background, unlike the
            ' right-aligned total defaults above it.
            If mvarItemQuerySubtotalStyle Is Nothing Then
                mvarItemQuerySubtotalStyle = mvarQueryDocument.CreateElement("QuerySubtotalStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySubtotalStyle)
                ' The subtotal default is the only total-style default without a bold font.
                cCdata = mvarQueryDocument.CreateCDataSection("Font:Tahoma, 11world;BackColor:Honeydew;ForeColor:Black;TextAlign:LeftCenter;")
                mvarItemQuerySubtotalStyle.AppendChild(cCdata)
            End If


            ' The length defaults are attributes rather than CDATA, so a new entry holds value="0"
            ' for both the row and the column header length.
            If mvarItemQueryTableRowHeaderLength Is Nothing Then
                mvarItemQueryTableRowHeaderLength = mvarQueryDocument.CreateElement("TableRowHeaderLength")
                ' "0" matches what the length getters return when the attribute is absent or
                ' unreadable, so a new file and an unreadable one behave alike.
                mvarItemQueryTableRowHeaderLength.SetAttribute("value", "0")
                mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderLength)
            End If

            ' Same default as the row header length. The value attribute is the element's only
            ' attribute and therefore its first, as the getter requires.
            If mvarItemQueryTableColumnHeaderLength Is Nothing Then
                mvarItemQueryTableColumnHeaderLength = mvarQueryDocument.CreateElement("TableColumnHeaderLength")
                mvarItemQueryTableColumnHeaderLength.SetAttribute("value", "0")
                mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderLength)
            End If

            'document hazır ama kayıt sonra yapılacak 

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The getter returns the name cached at load, not the live attribute. If the load stopped
    ''' before the name was read, it returns whatever mvarItemName held before; if it stopped at the
    ''' blank-name test, it returns that blank name.
    ''' </summary>
    Public Overrides Property ItemName As String
        Get
            Return mvarItemName
        End Get
        Set(ByVal Value As String)
            ' This neither updates the cached name nor saves. ItemName keeps returning the
            ' name read at load, and the new attribute reaches the file only with the next
            ' save made by another setter. Changing an existing name keeps it as the first
            ' attribute, which the load check requires. Renaming to CubePlayer makes the next
            ' load clear this entry, and renaming to or from Default changes IsDefault only on
            ' the next load.
            If mvarItemRoot Is Nothing Then Exit Property
            ' The setter accepts a blank name, but the next load would then reject the entry at
            ' the whitespace test, leave it invalid and skip its save.
            mvarItemRoot.SetAttribute("name", Value)
        End Set
    End Property

    ''' <summary>
    ''' Fixed at construction and never recomputed, so renaming an entry through ItemName does not
    ''' change it on this instance.
    ''' </summary>
    Public ReadOnly Property IsDefault As Boolean
        Get
            Return mvarIsDefault
        End Get
    End Property

    ''' <summary>
    ''' Returns the live element. Edits made through it change the document in memory, but the
    ''' cached fields here are not re-read, and nothing is saved until a setter in this class
    ''' saves.
    ''' </summary>
    Public ReadOnly Property ItemRoot As XmlElement
        Get
            Return mvarItemRoot
        End Get
    End Property

    ''' <summary>
    ''' This property is the template for every CDATA style property below; each differs only in its
    ''' field and element name. Reading never touches the file. Writing saves the whole document,
    ''' including any in-memory changes other code has made to it.
    ''' </summary>
    Public Property QueryAverageBottomStyle As String Implements IQueryTableStyle.QueryAverageBottomStyle
        Get
            ' Returns "" when the element is absent, has no children, or has a first child
            ' that is not a CDATA section; a plain text child also gives "". Only the first
            ' child is read and the result is trimmed, so a style stored with leading or
            ' trailing spaces comes back without them.
            Dim DefaultValue As String = ""
            ' The element is usually present after a load, because ReadQueryConfiguration supplies
            ' it. It can still be Nothing if the load failed or the defaults stopped early on an
            ' exception.
            If mvarItemQueryAverageBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryAverageBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            ' An empty element stays empty across loads, because ReadQueryConfiguration tests only
            ' for Nothing. This returns "" until the setter's append branch fills it.
            If mvarItemQueryAverageBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            ' The type is compared by its exact full name, so only XmlCDataSection itself
            ' matches.
            If mvarItemQueryAverageBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                ' The assignment below narrows XmlNode to XmlCDataSection implicitly, which
                ' compiles only with Option Strict Off. The type test above ensures the conversion
                ' succeeds at run time.
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryAverageBottomStyle.ChildNodes(0)
                ' The Value of a CDATA section is its raw text with no entity decoding, so
                ' characters such as < and & come back exactly as stored.
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            ' There are three cases. An absent element is created with the value. An element
            ' without children gets a new CDATA child. An existing first CDATA child is
            ' overwritten. Each case writes the whole document to mvarItemFile at once. If the
            ' first child is any other kind of node, the value is dropped and nothing is
            ' saved. The value is stored untrimmed; the getter trims it.
            If mvarItemQueryAverageBottomStyle Is Nothing Then
                ' A new element is appended at the end of the root, after every element the file
                ' already held.
                mvarItemQueryAverageBottomStyle = mvarQueryDocument.CreateElement("QueryAverageBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryAverageBottomStyle.AppendChild(cCdata)
                ' Each assignment rewrites the whole file, so setting several styles in a row
                ' writes it once per style.
                QueryDocument.Save(mvarItemFile)
            Else
                ' A count of zero means the file held this element empty. The value becomes its
                ' first and only child, and the getter reads it from then on.
                If mvarItemQueryAverageBottomStyle.ChildNodes Is Nothing Or mvarItemQueryAverageBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryAverageBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    ' If the first child is text, a comment or an element, this test fails and no
                    ' exception is raised. The caller has no sign that the value was not stored.
                    If mvarItemQueryAverageBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryAverageBottomStyle.ChildNodes(0)
                        ' Overwriting keeps the same node in place, so any siblings after the
                        ' CDATA stay as they were.
                        PValueCData.Value = Value
                        ' Saves even when the new value equals the old one, so every assignment
                        ' costs a full file write.
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the QueryAverageRightBottomStyle element's CDATA in the same way as
    ''' QueryAverageBottomStyle. Its default is the string shared by the Right and RightBottom
    ''' elements.
    ''' </summary>
    Public Property QueryAverageRightBottomStyle As String Implements IQueryTableStyle.QueryAverageRightBottomStyle
        Get
            Dim DefaultValue As String = ""
            ' Like the other RightBottom getters, this returns the shared Right default text on an
            ' untouched entry, because that text has no surrounding spaces to trim.
            If mvarItemQueryAverageRightBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryAverageRightBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryAverageRightBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryAverageRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryAverageRightBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryAverageRightBottomStyle Is Nothing Then
                ' The element name string must match the load loop exactly. Otherwise the next
                ' load would ignore this element and ReadQueryConfiguration would add a default
                ' beside it.
                mvarItemQueryAverageRightBottomStyle = mvarQueryDocument.CreateElement("QueryAverageRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageRightBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryAverageRightBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryAverageRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryAverageRightBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryAverageRightBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryAverageRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryAverageRightBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryAverageRightStyle, handled as in QueryAverageBottomStyle. Its default is
    ''' the shared Right string.
    ''' </summary>
    Public Property QueryAverageRightStyle As String Implements IQueryTableStyle.QueryAverageRightStyle
        Get
            Dim DefaultValue As String = ""
            ' On an untouched entry this getter and QueryAverageRightBottomStyle return identical
            ' text, since both defaults use the shared Right string.
            If mvarItemQueryAverageRightStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryAverageRightStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryAverageRightStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryAverageRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryAverageRightStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryAverageRightStyle Is Nothing Then
                ' Reached only when the load left this field Nothing. After this save the element
                ' exists in the file, and later loads cache it in the loop.
                mvarItemQueryAverageRightStyle = mvarQueryDocument.CreateElement("QueryAverageRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageRightStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryAverageRightStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryAverageRightStyle.ChildNodes Is Nothing Or mvarItemQueryAverageRightStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryAverageRightStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryAverageRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryAverageRightStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryDifferenceBottomStyle, handled as in QueryAverageBottomStyle. Its default
    ''' is the shared Bottom string.
    ''' </summary>
    Public Property QueryDifferenceBottomStyle As String Implements IQueryTableStyle.QueryDifferenceBottomStyle
        Get
            Dim DefaultValue As String = ""
            ' QueryDifferenceBottomStyle and the other Bottom getters return the same text until
            ' one of them is assigned; each then changes independently.
            If mvarItemQueryDifferenceBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryDifferenceBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryDifferenceBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryDifferenceBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryDifferenceBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryDifferenceBottomStyle Is Nothing Then
                ' Appending here puts the new element after the other difference elements, but
                ' position under the root does not matter to the load loop.
                mvarItemQueryDifferenceBottomStyle = mvarQueryDocument.CreateElement("QueryDifferenceBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryDifferenceBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryDifferenceBottomStyle.ChildNodes Is Nothing Or mvarItemQueryDifferenceBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryDifferenceBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryDifferenceBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryDifferenceBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryDifferenceRightBottomStyle, handled as in QueryAverageBottomStyle. Its
    ''' default is the shared Right string.
    ''' </summary>
    Public Property QueryDifferenceRightBottomStyle As String Implements IQueryTableStyle.QueryDifferenceRightBottomStyle
        Get
            Dim DefaultValue As String = ""
            If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryDifferenceRightBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            ' Only an exact XmlCDataSection passes this test; a CDATA child preceded by whitespace
            ' text, as produced by some editors, fails it and the getter returns "".
            If mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
                ' Creates the element with the new value as its CDATA, skipping the default, so
                ' the file never holds the default for this entry.
                mvarItemQueryDifferenceRightBottomStyle = mvarQueryDocument.CreateElement("QueryDifferenceRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryDifferenceRightBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryDifferenceRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryDifferenceRightBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryDifferenceRightStyle, handled as in QueryAverageBottomStyle. Its default is
    ''' the shared Right string.
    ''' </summary>
    Public Property QueryDifferenceRightStyle As String Implements IQueryTableStyle.QueryDifferenceRightStyle
        Get
            Dim DefaultValue As String = ""
            ' Returns "" only when load failed or defaults stopped early; otherwise the shared
            ' Right text or an assigned value is returned.
            If mvarItemQueryDifferenceRightStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryDifferenceRightStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryDifferenceRightStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryDifferenceRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryDifferenceRightStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryDifferenceRightStyle Is Nothing Then
                ' The name QueryDifferenceRightStyle matches the property, the field suffix and
                ' the loop branch, so all three places must change together if it is renamed.
                mvarItemQueryDifferenceRightStyle = mvarQueryDocument.CreateElement("QueryDifferenceRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryDifferenceRightStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryDifferenceRightStyle.ChildNodes Is Nothing Or mvarItemQueryDifferenceRightStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryDifferenceRightStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryDifferenceRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryDifferenceRightStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryMaxStyle, handled as in QueryAverageBottomStyle. Its default is a string of
    ''' its own, not the shared Right or Bottom one.
    ''' </summary>
    Public Property QueryMaxStyle As String Implements IQueryTableStyle.QueryMaxStyle
        Get
            Dim DefaultValue As String = ""
            ' Max has its own default string, so on an untouched entry this returns the
            ' red-background text, unlike any other getter.
            If mvarItemQueryMaxStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryMaxStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryMaxStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryMaxStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryMaxStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryMaxStyle Is Nothing Then
                ' Only the Max and Min elements sit outside the positional groups; like every
                ' setter here, creating this element saves the document at once.
                mvarItemQueryMaxStyle = mvarQueryDocument.CreateElement("QueryMaxStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMaxStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryMaxStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryMaxStyle.ChildNodes Is Nothing Or mvarItemQueryMaxStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryMaxStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryMaxStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryMaxStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryMinStyle, handled as in QueryAverageBottomStyle. Like QueryMaxStyle, its
    ''' default is a string of its own.
    ''' </summary>
    Public Property QueryMinStyle As String Implements IQueryTableStyle.QueryMinStyle
        Get
            Dim DefaultValue As String = ""
            ' Returns the blue Min default on an untouched entry, the counterpart of
            ' QueryMaxStyle's red one.
            If mvarItemQueryMinStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryMinStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryMinStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryMinStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryMinStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryMinStyle Is Nothing Then
                ' Creates QueryMinStyle at the end of the root when the load did not supply it,
                ' then saves.
                mvarItemQueryMinStyle = mvarQueryDocument.CreateElement("QueryMinStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMinStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryMinStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryMinStyle.ChildNodes Is Nothing Or mvarItemQueryMinStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryMinStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryMinStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryMinStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryPercentInSeriesBottomStyle, handled as in QueryAverageBottomStyle. Its
    ''' default is the shared Bottom string.
    ''' </summary>
    Public Property QueryPercentInSeriesBottomStyle As String Implements IQueryTableStyle.QueryPercentInSeriesBottomStyle
        Get
            Dim DefaultValue As String = ""
            ' The percent-in-series Bottom getter returns the shared Bottom text until it is
            ' assigned.
            If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
                ' The element name includes "Series", which tells it apart from the percent-in-set
                ' element created elsewhere; mixing the two names would swap their styles.
                mvarItemQueryPercentInSeriesBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSeriesBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSeriesBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSeriesBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryPercentInSeriesRightBottomStyle, handled as in QueryAverageBottomStyle. Its
    ''' default is the shared Right string.
    ''' </summary>
    Public Property QueryPercentInSeriesRightBottomStyle As String Implements IQueryTableStyle.QueryPercentInSeriesRightBottomStyle
        Get
            Dim DefaultValue As String = ""
            ' The percent-in-series RightBottom getter returns the shared Right text on an
            ' untouched entry.
            If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
                ' Creating the element here and again in ReadQueryConfiguration never happens for
                ' one instance, because both first check that the field is Nothing.
                mvarItemQueryPercentInSeriesRightBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryPercentInSeriesRightStyle, handled as in QueryAverageBottomStyle. Its
    ''' default is the shared Right string.
    ''' </summary>
    Public Property QueryPercentInSeriesRightStyle As String Implements IQueryTableStyle.QueryPercentInSeriesRightStyle
        Get
            Dim DefaultValue As String = ""
            ' Percent-in-series Right is read the same way; a value assigned with surrounding
            ' spaces is returned trimmed.
            If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSeriesRightStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSeriesRightStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
                ' Appended to the root of this entry only; other QueryTableStyle entries in the
                ' same document are not touched, although the save writes them too.
                mvarItemQueryPercentInSeriesRightStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSeriesRightStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSeriesRightStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSeriesRightStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSeriesRightStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryPercentInSetBottomStyle, handled as in QueryAverageBottomStyle. Its default
    ''' is the shared Bottom string.
    ''' </summary>
    Public Property QueryPercentInSetBottomStyle As String Implements IQueryTableStyle.QueryPercentInSetBottomStyle
        Get
            Dim DefaultValue As String = ""
            ' The percent-in-set Bottom getter returns the shared Bottom text on an untouched
            ' entry.
            If mvarItemQueryPercentInSetBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSetBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSetBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSetBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryPercentInSetBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryPercentInSetBottomStyle Is Nothing Then
                ' The name must differ from the percent-in-series one by "Set" only, exactly as in
                ' the loop.
                mvarItemQueryPercentInSetBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSetBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSetBottomStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSetBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryPercentInSetBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryPercentInSetBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryPercentInSetRightBottomStyle, handled as in QueryAverageBottomStyle. Its
    ''' default is the shared Right string.
    ''' </summary>
    Public Property QueryPercentInSetRightBottomStyle As String Implements IQueryTableStyle.QueryPercentInSetRightBottomStyle
        Get
            Dim DefaultValue As String = ""
            ' The percent-in-set RightBottom getter returns the shared Right text on an untouched
            ' entry.
            If mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
                ' Creates the element with the assigned text when the field is Nothing, then
                ' writes the whole document.
                mvarItemQueryPercentInSetRightBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSetRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetRightBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSetRightBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetRightBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryPercentInSetRightBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryPercentInSetRightStyle, handled as in QueryAverageBottomStyle. Its default
    ''' is the shared Right string.
    ''' </summary>
    Public Property QueryPercentInSetRightStyle As String Implements IQueryTableStyle.QueryPercentInSetRightStyle
        Get
            Dim DefaultValue As String = ""
            ' The percent-in-set Right getter follows the same first-CDATA rule as every style
            ' getter.
            If mvarItemQueryPercentInSetRightStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSetRightStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSetRightStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryPercentInSetRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryPercentInSetRightStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryPercentInSetRightStyle Is Nothing Then
                ' Appended after existing children; the load loop assigns fields by name, not by
                ' position.
                mvarItemQueryPercentInSetRightStyle = mvarQueryDocument.CreateElement("QueryPercentInSetRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryPercentInSetRightStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryPercentInSetRightStyle.ChildNodes Is Nothing Or mvarItemQueryPercentInSetRightStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryPercentInSetRightStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryPercentInSetRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryPercentInSetRightStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The element is named TableStyleType, not after the property. It has no default, so this
    ''' returns "" until a value is assigned, and this setter is the only place that creates the
    ''' element.
    ''' </summary>
    Public Property QueryStyleType_Table As String Implements IQueryTableStyle.QueryStyleType_Table
        Get
            Dim DefaultValue As String = ""
            ' For a file that never had TableStyleType, this early return is the normal path, and
            ' "" is the result until the first assignment.
            If mvarItemQueryStyleType_Table Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryStyleType_Table.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryStyleType_Table.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryStyleType_Table.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryStyleType_Table.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryStyleType_Table Is Nothing Then
                ' After this save the next load finds TableStyleType in the loop and caches it, so
                ' the value survives from then on.
                mvarItemQueryStyleType_Table = mvarQueryDocument.CreateElement("TableStyleType")
                mvarItemRoot.AppendChild(mvarItemQueryStyleType_Table)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryStyleType_Table.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryStyleType_Table.ChildNodes Is Nothing Or mvarItemQueryStyleType_Table.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryStyleType_Table.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryStyleType_Table.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryStyleType_Table.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Element QueryRankBottomStyle, handled as in QueryAverageBottomStyle. Its default is the
    ''' shared Bottom string.
    ''' </summary>
    Public Property QueryRankBottomStyle As String Implements IQueryTableStyle.QueryRankBottomStyle
        Get
            Dim DefaultValue As String = ""
            ' The rank Bottom getter returns the shared Bottom text on an untouched entry.
            If mvarItemQueryRankBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryRankBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryRankBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryRankBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryRankBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryRankBottomStyle Is Nothing Then
                ' Creates QueryRankBottomStyle with the assigned text and saves it.
                mvarItemQueryRankBottomStyle = mvarQueryDocument.CreateElement("QueryRankBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryRankBottomStyle.ChildNodes Is Nothing Or mvarItemQueryRankBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryRankBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryRankBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryRankBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryRankRightBottomStyle, handled as in QueryAverageBottomStyle. Its default is
    ''' the shared Right string.
    ''' </summary>
    Public Property QueryRankRightBottomStyle As String Implements IQueryTableStyle.QueryRankRightBottomStyle
        Get
            Dim DefaultValue As String = ""
            ' The rank RightBottom getter returns the shared Right text on an untouched entry.
            If mvarItemQueryRankRightBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryRankRightBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryRankRightBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryRankRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryRankRightBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryRankRightBottomStyle Is Nothing Then
                ' The name must match the loop branch exactly, since matching there is
                ' case-sensitive.
                mvarItemQueryRankRightBottomStyle = mvarQueryDocument.CreateElement("QueryRankRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankRightBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryRankRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryRankRightBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryRankRightBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryRankRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryRankRightBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QueryRankRightStyle, handled as in QueryAverageBottomStyle. Its default is the
    ''' shared Right string.
    ''' </summary>
    Public Property QueryRankRightStyle As String Implements IQueryTableStyle.QueryRankRightStyle
        Get
            Dim DefaultValue As String = ""
            ' The rank Right getter returns "" only when the field is Nothing or its first child
            ' is not CDATA.
            If mvarItemQueryRankRightStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryRankRightStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryRankRightStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryRankRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryRankRightStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryRankRightStyle Is Nothing Then
                ' Creates the element when missing and saves the document at once.
                mvarItemQueryRankRightStyle = mvarQueryDocument.CreateElement("QueryRankRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankRightStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryRankRightStyle.ChildNodes Is Nothing Or mvarItemQueryRankRightStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryRankRightStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryRankRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryRankRightStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Element QuerySumsBottomStyle, handled as in QueryAverageBottomStyle. Its default is the
    ''' shared Bottom string.
    ''' </summary>
    Public Property QuerySumsBottomStyle As String Implements IQueryTableStyle.QuerySumsBottomStyle
        Get
            Dim DefaultValue As String = ""
            ' The sums Bottom getter returns the shared Bottom text on an untouched entry.
            If mvarItemQuerySumsBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQuerySumsBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQuerySumsBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQuerySumsBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQuerySumsBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQuerySumsBottomStyle Is Nothing Then
                ' The element name equals the property name here, unlike DataStyle and EmptyArea.
                mvarItemQuerySumsBottomStyle = mvarQueryDocument.CreateElement("QuerySumsBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQuerySumsBottomStyle.ChildNodes Is Nothing Or mvarItemQuerySumsBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQuerySumsBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQuerySumsBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQuerySumsBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QuerySumsRightBottomStyle, handled as in QueryAverageBottomStyle. Its default is
    ''' the shared Right string.
    ''' </summary>
    Public Property QuerySumsRightBottomStyle As String Implements IQueryTableStyle.QuerySumsRightBottomStyle
        Get
            Dim DefaultValue As String = ""
            ' The sums RightBottom getter returns the shared Right text on an untouched entry.
            If mvarItemQuerySumsRightBottomStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQuerySumsRightBottomStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQuerySumsRightBottomStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQuerySumsRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQuerySumsRightBottomStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQuerySumsRightBottomStyle Is Nothing Then
                ' Creates QuerySumsRightBottomStyle and saves; for this field
                ' ReadQueryConfiguration is the only other place that creates the element.
                mvarItemQuerySumsRightBottomStyle = mvarQueryDocument.CreateElement("QuerySumsRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightBottomStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsRightBottomStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQuerySumsRightBottomStyle.ChildNodes Is Nothing Or mvarItemQuerySumsRightBottomStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQuerySumsRightBottomStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQuerySumsRightBottomStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQuerySumsRightBottomStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element QuerySumsRightStyle, handled as in QueryAverageBottomStyle. Its default is the
    ''' shared Right string.
    ''' </summary>
    Public Property QuerySumsRightStyle As String Implements IQueryTableStyle.QuerySumsRightStyle
        Get
            Dim DefaultValue As String = ""
            ' Sums Right is the first total style created by ReadQueryConfiguration, so on a new
            ' entry its element comes right after the empty area element.
            If mvarItemQuerySumsRightStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQuerySumsRightStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQuerySumsRightStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQuerySumsRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQuerySumsRightStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQuerySumsRightStyle Is Nothing Then
                ' Creates the element at the end of the root with the assigned text, then saves.
                mvarItemQuerySumsRightStyle = mvarQueryDocument.CreateElement("QuerySumsRightStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsRightStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQuerySumsRightStyle.ChildNodes Is Nothing Or mvarItemQuerySumsRightStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQuerySumsRightStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQuerySumsRightStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQuerySumsRightStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The element is named DataStyle, not after the property. The name must stay the same in
    ''' the load loop, in ReadQueryConfiguration and in this setter, or existing files lose
    ''' their data style and gain a second default element.
    ''' </summary>
    Public Property QueryTableDataStyle As String Implements IQueryTableStyle.QueryTableDataStyle
        Get
            Dim DefaultValue As String = ""
            ' The data style getter returns the white, right-aligned default on an untouched
            ' entry.
            If mvarItemQueryTableDataStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableDataStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableDataStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryTableDataStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryTableDataStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableDataStyle Is Nothing Then
                ' Uses the name DataStyle, as in the loop and in ReadQueryConfiguration.
                mvarItemQueryTableDataStyle = mvarQueryDocument.CreateElement("DataStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableDataStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableDataStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableDataStyle.ChildNodes Is Nothing Or mvarItemQueryTableDataStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableDataStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryTableDataStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryTableDataStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Element TableRowHeaderStyle, handled as in QueryAverageBottomStyle. Its default is
    ''' centred text.
    ''' </summary>
    Public Property QueryTableRowHeaderStyle As String Implements IQueryTableStyle.QueryTableRowHeaderStyle
        Get
            Dim DefaultValue As String = ""
            ' The row header getter returns the centred default text on an untouched entry. A
            ' CubePlayer entry always gets it back at each load, because that entry is cleared
            ' before loading.
            If mvarItemQueryTableRowHeaderStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableRowHeaderStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableRowHeaderStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryTableRowHeaderStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryTableRowHeaderStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)

            If mvarItemQueryTableRowHeaderStyle Is Nothing Then
                ' Creates TableRowHeaderStyle when missing. For an entry named CubePlayer,
                ' anything written here is replaced by the default on the next load.
                mvarItemQueryTableRowHeaderStyle = mvarQueryDocument.CreateElement("TableRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableRowHeaderStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableRowHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableRowHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableRowHeaderStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryTableRowHeaderStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryTableRowHeaderStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element TableColumnHeaderStyle, handled as in QueryAverageBottomStyle. Its default is
    ''' left-aligned text with the same colours as the row header.
    ''' </summary>
    Public Property QueryTableColumnHeaderStyle As String Implements IQueryTableStyle.QueryTableColumnHeaderStyle
        Get
            Dim DefaultValue As String = ""
            ' The column header getter returns the left-aligned default on an untouched entry.
            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableColumnHeaderStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableColumnHeaderStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryTableColumnHeaderStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryTableColumnHeaderStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then
                ' Creates TableColumnHeaderStyle and saves the whole document at once.
                mvarItemQueryTableColumnHeaderStyle = mvarQueryDocument.CreateElement("TableColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableColumnHeaderStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableColumnHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableColumnHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableColumnHeaderStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryTableColumnHeaderStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryTableColumnHeaderStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element TableExtraRowHeaderStyle, handled as in QueryAverageBottomStyle. Its default
    ''' includes a Border entry.
    ''' </summary>
    Public Property QueryTableExtraRowHeaderStyle As String Implements IQueryTableStyle.QueryTableExtraRowHeaderStyle
        Get
            Dim DefaultValue As String = ""
            ' The extra row header getter returns the yellow default with its Border entry on an
            ' untouched entry.
            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
                ' Creates TableExtraRowHeaderStyle when missing, using the same name as the loop.
                mvarItemQueryTableExtraRowHeaderStyle = mvarQueryDocument.CreateElement("TableExtraRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraRowHeaderStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableExtraRowHeaderStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableExtraRowHeaderStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Element TableExtraColumnHeaderStyle, handled as in QueryAverageBottomStyle. Its default
    ''' includes Border, Trimming and WordWrap entries.
    ''' </summary>
    Public Property QueryTableExtraColumnHeaderStyle As String Implements IQueryTableStyle.QueryTableExtraColumnHeaderStyle
        Get
            Dim DefaultValue As String = ""
            ' The extra column header getter returns the SteelBlue default, including its Trimming
            ' and WordWrap entries, on an untouched entry.
            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
                ' Creates TableExtraColumnHeaderStyle with the assigned text and saves.
                mvarItemQueryTableExtraColumnHeaderStyle = mvarQueryDocument.CreateElement("TableExtraColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraColumnHeaderStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The layout is stored as enum text rather than as a number, so the file stays readable but
    ''' depends on the enum names staying the same.
    ''' </summary>
    Public Property QueryTableResultsMode As GridResultsModeEnum Implements IQueryDisplayMode.QueryTableResultsMode
        Get
            ' Every unreadable case falls back to GridMeasureSelectedOnRightAndBottom, the
            ' same value ReadQueryConfiguration writes for a new file. Only the first
            ' attribute is examined, and it must be named "value".
            If mvarItemTableResultsDisplay Is Nothing Then Return GridResultsModeEnum.GridMeasureSelectedOnRightAndBottom
            ' An element with no attributes, such as an empty TableResultsDisplay element, returns
            ' the fallback.
            If mvarItemTableResultsDisplay.Attributes.Count <= 0 Then Return GridResultsModeEnum.GridMeasureSelectedOnRightAndBottom
            ' With another attribute first, for example a="x" followed by
            ' value="GridMeasuresOnColumns", this returns the fallback even though value is
            ' present.
            If Not mvarItemTableResultsDisplay.Attributes(0).Name = "value" Then Return GridResultsModeEnum.GridMeasureSelectedOnRightAndBottom
            If mvarItemTableResultsDisplay.Attributes(0).Value Is Nothing Then Return GridResultsModeEnum.GridMeasureSelectedOnRightAndBottom
            ' A value made only of spaces counts as empty and returns the fallback.
            If mvarItemTableResultsDisplay.Attributes(0).Value.Trim() = "" Then Return GridResultsModeEnum.GridMeasureSelectedOnRightAndBottom
            ' The comparison is exact and case-sensitive against the enum names, and the value
            ' is not trimmed. " GridMeasuresOnColumns" or "gridmeasuresoncolumns" therefore
            ' reads as the fallback. A new enum member needs its own branch here; otherwise it
            ' is saved but read back as GridMeasureSelectedOnRightAndBottom.
            Dim MyValue As String = mvarItemTableResultsDisplay.Attributes(0).Value
            If MyValue = GridResultsModeEnum.GridMeasureSelectedOnRightAndBottom.ToString Then
                Return GridResultsModeEnum.GridMeasureSelectedOnRightAndBottom
            ElseIf MyValue = GridResultsModeEnum.DesignMeasureAllSetOnBottom.ToString Then
                Return GridResultsModeEnum.DesignMeasureAllSetOnBottom
            ElseIf MyValue = GridResultsModeEnum.DesignMeasureAllSetOnRight.ToString Then
                Return GridResultsModeEnum.DesignMeasureAllSetOnRight
            ElseIf MyValue = GridResultsModeEnum.GridMeasureSelectedOnBottom.ToString Then
                Return GridResultsModeEnum.GridMeasureSelectedOnBottom
            ElseIf MyValue = GridResultsModeEnum.GridMeasureSelectedOnRight.ToString Then
                Return GridResultsModeEnum.GridMeasureSelectedOnRight
            ElseIf MyValue = GridResultsModeEnum.GridOneExceptionMeasureAllSetSelectionOnBottom.ToString Then
                Return GridResultsModeEnum.GridOneExceptionMeasureAllSetSelectionOnBottom
            ElseIf MyValue = GridResultsModeEnum.GridOneExceptionMeasureAllSetSelectionOnRight.ToString Then
                Return GridResultsModeEnum.GridOneExceptionMeasureAllSetSelectionOnRight
            ElseIf MyValue = GridResultsModeEnum.GridExceptionMeasureAllSetOnBottom.ToString Then
                Return GridResultsModeEnum.GridExceptionMeasureAllSetOnBottom
            ElseIf MyValue = GridResultsModeEnum.GridExceptionMeasureAllSetOnRight.ToString Then
                Return GridResultsModeEnum.GridExceptionMeasureAllSetOnRight
            ElseIf MyValue = GridResultsModeEnum.GridMeasuresOnColumns.ToString Then
                Return GridResultsModeEnum.GridMeasuresOnColumns

            End If
            ' Reached for text that matches no branch, such as a number or an unknown name.
            Return GridResultsModeEnum.GridMeasureSelectedOnRightAndBottom
        End Get
        Set(ByVal Value As GridResultsModeEnum)
            ' Writes the enum name. A number outside the enum, such as 99 cast to
            ' GridResultsModeEnum, is written as "99" and read back as the fallback. This
            ' setter relies on the TableResultsDisplay element, which ReadQueryConfiguration
            ' creates when it is absent.
            mvarItemTableResultsDisplay.SetAttribute("value", Value.ToString)
            ' If another attribute comes before value on this element, SetAttribute updates value
            ' in place without moving it, and the getter keeps returning the fallback after the
            ' save.
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' The element is named EmptyArea, not after the property. The name must match in the load
    ''' loop, in ReadQueryConfiguration and in this setter.
    ''' </summary>
    Public Property QueryTableEmptyAreaStyle As String Implements IQueryTableStyle.QueryTableEmptyAreaStyle
        Get
            Dim DefaultValue As String = ""
            ' The empty area getter returns the default with a ControlDarkDark border on an
            ' untouched entry.
            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableEmptyAreaStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQueryTableEmptyAreaStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQueryTableEmptyAreaStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQueryTableEmptyAreaStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then
                ' Creates the element under the name EmptyArea, as in the loop.
                mvarItemQueryTableEmptyAreaStyle = mvarQueryDocument.CreateElement("EmptyArea")
                mvarItemRoot.AppendChild(mvarItemQueryTableEmptyAreaStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableEmptyAreaStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQueryTableEmptyAreaStyle.ChildNodes Is Nothing Or mvarItemQueryTableEmptyAreaStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQueryTableEmptyAreaStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQueryTableEmptyAreaStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQueryTableEmptyAreaStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Element QuerySubtotalStyle, handled as in QueryAverageBottomStyle. Its default is the
    ''' only total-style default that is not bold.
    ''' </summary>
    Public Property QuerySubtotalStyle As String Implements IQueryTableStyle.QuerySubtotalStyle
        Get
            Dim DefaultValue As String = ""
            ' The subtotal getter returns the Honeydew, left-aligned default on an untouched
            ' entry.
            If mvarItemQuerySubtotalStyle Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQuerySubtotalStyle.ChildNodes Is Nothing Then
                Return DefaultValue
            End If
            If mvarItemQuerySubtotalStyle.ChildNodes.Count <= 0 Then
                Return DefaultValue
            End If
            If mvarItemQuerySubtotalStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim PValueCData As System.Xml.XmlCDataSection
                PValueCData = mvarItemQuerySubtotalStyle.ChildNodes(0)
                DefaultValue = PValueCData.Value
            End If
            Return DefaultValue.Trim()
        End Get
        Set(ByVal Value As String)
            If mvarItemQuerySubtotalStyle Is Nothing Then
                ' Creates QuerySubtotalStyle with the assigned text and saves.
                mvarItemQuerySubtotalStyle = mvarQueryDocument.CreateElement("QuerySubtotalStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySubtotalStyle)
                Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                mvarItemQuerySubtotalStyle.AppendChild(cCdata)
                QueryDocument.Save(mvarItemFile)
            Else
                If mvarItemQuerySubtotalStyle.ChildNodes Is Nothing Or mvarItemQuerySubtotalStyle.ChildNodes.Count <= 0 Then
                    Dim cCdata As XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
                    mvarItemQuerySubtotalStyle.AppendChild(cCdata)
                    QueryDocument.Save(mvarItemFile)
                Else
                    If mvarItemQuerySubtotalStyle.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                        Dim PValueCData As System.Xml.XmlCDataSection
                        PValueCData = mvarItemQuerySubtotalStyle.ChildNodes(0)
                        PValueCData.Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The value is kept in the first attribute, which must be named "value". Every unreadable
    ''' case gives 0, the same number ReadQueryConfiguration writes for a new file.
    ''' </summary>
    Public Property QueryTableRowHeaderLength As Integer Implements IQueryTableStyle.QueryTableRowHeaderLength
        Get
            If mvarItemQueryTableRowHeaderLength Is Nothing Then Return 0
            If mvarItemQueryTableRowHeaderLength.Attributes.Count <= 0 Then Return 0
            ' For a value of 5 written after another attribute, the first attribute is not value,
            ' so 0 is returned.
            If Not mvarItemQueryTableRowHeaderLength.Attributes(0).Name = "value" Then Return 0
            If mvarItemQueryTableRowHeaderLength.Attributes(0).Value Is Nothing Then Return 0
            If mvarItemQueryTableRowHeaderLength.Attributes(0).Value.Trim() = "" Then Return 0
            ' The attribute string converts to Integer through Visual Basic's implicit
            ' conversion. "12" gives 12 and "-3" gives -3, while "12.5" gives 12 and "13.5"
            ' gives 14 because rounding goes to the even number. Non-numeric text, or a number
            ' beyond the Integer range, throws inside the Try and gives 0, the same as a
            ' missing attribute.
            Try
                ' Surrounding spaces do not block conversion: " 12 " gives 12, because the string
                ' conversion accepts leading and trailing white space.
                Return mvarItemQueryTableRowHeaderLength.Attributes(0).Value
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' There is no range check, so negative values are written as given. This setter
            ' relies on the TableRowHeaderLength element, which ReadQueryConfiguration creates
            ' when it is absent.
            mvarItemQueryTableRowHeaderLength.SetAttribute("value", Value.ToString)
            ' Each assignment writes the whole file, even when the same number is stored again.
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' The value is kept in the first attribute, which must be named "value". Every unreadable
    ''' case gives 0, as for the row header length.
    ''' </summary>
    Public Property QueryTableColumnHeaderLength As Integer Implements IQueryTableStyle.QueryTableColumnHeaderLength
        Get
            ' Conversion works as for QueryTableRowHeaderLength: non-numeric or out-of-range
            ' text gives 0.
            If mvarItemQueryTableColumnHeaderLength Is Nothing Then Return 0 'Default
            If mvarItemQueryTableColumnHeaderLength.Attributes.Count <= 0 Then Return 0 'Default
            ' A first attribute other than value gives 0, as for the row header length.
            If Not mvarItemQueryTableColumnHeaderLength.Attributes(0).Name = "value" Then Return 0 'Default
            If mvarItemQueryTableColumnHeaderLength.Attributes(0).Value Is Nothing Then Return 0 'Default
            If mvarItemQueryTableColumnHeaderLength.Attributes(0).Value.Trim() = "" Then Return 0 'Default
            Try
                ' The string is converted by Visual Basic's implicit conversion, so "7" gives 7.
                Return mvarItemQueryTableColumnHeaderLength.Attributes(0).Value
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)

            ' There is no range check, so negative values are written as given. This setter
            ' relies on the TableColumnHeaderLength element, which ReadQueryConfiguration
            ' creates when it is absent.
            mvarItemQueryTableColumnHeaderLength.SetAttribute("value", Value.ToString)
            ' Saves the whole document after writing the number as text.
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ' End of Exceptional properties'

    Public Sub RemoveExceptions(Optional ByVal mySave As Boolean = True) Implements IQueryTableStyle.RemoveExceptions

    End Sub

    ''' <summary>
    ''' The body is empty, so the member and its max and min styles are not recorded anywhere and
    ''' nothing is saved, whatever mySave holds.
    ''' </summary>
    Public Sub AddExceptionMember(ByVal MyMember As QueryMeasure,
                           ByVal MyMaxStyle As String, ByVal MyMinStyle As String,
                           Optional ByVal MyReCreate As Boolean = False,
                           Optional ByVal mySave As Boolean = False, Optional ByVal UzmiM As String = "") Implements IQueryTableStyle.AddExceptionMember

    End Sub


    ''' <summary>
    ''' The getter has no Return, so Visual Basic yields the Boolean default, False.
    ''' </summary>
    Public ReadOnly Property IsExceptionDefined As Boolean Implements IQueryTableStyle.IsExceptionDefined
        Get

        End Get
    End Property

    ''' <summary>
    ''' The getter has no Return, so it yields Nothing.
    ''' </summary>
    Public ReadOnly Property QueryExceptions As QueryExceptions Implements IQueryTableStyle.QueryExceptions
        Get

        End Get
    End Property


    Public Function GetParameterMdx() As String Implements IQueryTableStyle.GetParameterMdx
        ' Returns an empty string whatever the document holds.
        Return ""
    End Function

    ''' <summary>
    ''' The body is empty, so the MDX text passed in is not kept.
    ''' </summary>
    Public Sub SetParametersMdx(ByVal MyMdx As String) Implements IQueryTableStyle.SetParametersMdx

    End Sub

    ' End of Exceptional Members 

    Public Property QueryDisplayMode As DisplayModeEnum Implements IQueryDisplayMode.QueryDisplayMode
        Get
            ' The fallback NamePlusSize matches the default ReadQueryConfiguration writes, so
            ' a new file and an unreadable value display the same way.
            If mvarItemTableDisplayMode Is Nothing Then Return DisplayModeEnum.NamePlusSize
            ' An element without attributes returns NamePlusSize.
            If mvarItemTableDisplayMode.Attributes.Count <= 0 Then Return DisplayModeEnum.NamePlusSize
            If Not mvarItemTableDisplayMode.Attributes(0).Name = "value" Then Return DisplayModeEnum.NamePlusSize
            If mvarItemTableDisplayMode.Attributes(0).Value Is Nothing Then Return DisplayModeEnum.NamePlusSize
            If mvarItemTableDisplayMode.Attributes(0).Value.Trim() = "" Then Return DisplayModeEnum.NamePlusSize
            Dim Val As String = mvarItemTableDisplayMode.Attributes(0).Value
            ' Name is bracketed because it is a Visual Basic keyword. As with the results
            ' mode, the stored text must equal the enum name exactly, with no surrounding
            ' spaces and in the same case.
            If Val = DisplayModeEnum.[Name].ToString Then
                ' Name is the only value besides NamePlusSize and Caption that reads back as
                ' itself.
                Return DisplayModeEnum.[Name]
            ElseIf Val = DisplayModeEnum.NamePlusSize.ToString Then
                Return DisplayModeEnum.NamePlusSize
            ElseIf Val = DisplayModeEnum.Caption.ToString Then
                Return DisplayModeEnum.Caption
            ElseIf Val = DisplayModeEnum.Unkown.ToString Then
                ' Storing DisplayModeEnum.Unkown writes "Unkown", but it reads back as
                ' NamePlusSize, so that value never round-trips.
                Return DisplayModeEnum.NamePlusSize
            End If
            'Default
            Return DisplayModeEnum.NamePlusSize
        End Get
        Set(ByVal Value As DisplayModeEnum)
            ' Writes the enum name and saves the whole document. This setter relies on the
            ' TableDisplayMode element, which ReadQueryConfiguration creates when it is
            ' absent.
            mvarItemTableDisplayMode.SetAttribute("value", Value.ToString)
            ' Saves the whole document even when the assigned value reads back differently, as
            ' with Unkown.
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Created per instance and never read from or written to the XML document, so nothing put
    ''' into it is saved or reaches a new instance.
    ''' </summary>
    Dim measureStyles As QueryMeasureStyles = New QueryMeasureStyles

    ''' <summary>
    ''' Returns the same collection object on every call, so changes made by one caller are seen by
    ''' later callers of this instance.
    ''' </summary>
    Public ReadOnly Property QueryMeasureStyles As QueryMeasureStyles Implements IQueryTableStyle.QueryMeasureStyles
        Get
            Return Me.measureStyles
        End Get
    End Property

    ''' <summary>
    ''' The getter has no Return, so it yields False.
    ''' </summary>
    Public ReadOnly Property IsMeasureStyleDefined As Boolean Implements IQueryTableStyle.IsMeasureStyleDefined
        Get

        End Get
    End Property

    ''' <summary>
    ''' The body is empty, so the measures passed ByRef are neither read nor replaced.
    ''' </summary>
    Public Sub AddMeasureStyles(ByRef MyMembers As QueryMeasures) Implements IQueryTableStyle.AddMeasureStyles

    End Sub

    ''' <summary>
    ''' The body is empty, so no measure style is removed and nothing is saved.
    ''' </summary>
    Public Sub RemoveMeasureStyle(Optional ByVal mySave As Boolean = True) Implements IQueryTableStyle.RemoveMeasureStyle

    End Sub


    ''' <summary>
    ''' The body is empty, so the measures passed in are left unchanged.
    ''' </summary>
    Public Sub PrepareMeasureStyles(ByRef MyMembers As QueryMeasures) Implements IQueryTableStyle.PrepareMeasureStyles

    End Sub

    ''' <summary>
    ''' All saves go through this property, while element creation uses the field directly. The
    ''' root and the cached elements stay in the document they were read from. After another
    ''' document is assigned, saves write that document and no longer include edits made to
    ''' these elements.
    ''' </summary>
    Public Overridable Property QueryDocument As Garrotix.Orion.Core.CubePlayerXmlDocument Implements IQueryTableStyle.QueryDocument
        Get
            ' Every save in the style, mode and length setters goes through this getter.
            Return Me.mvarQueryDocument
        End Get
        Set(ByVal value As Garrotix.Orion.Core.CubePlayerXmlDocument)
            ' Element creation reads mvarQueryDocument, so after a new document is assigned, new
            ' elements belong to it while the root does not. XmlNode.AppendChild raises
            ' ArgumentException when the node comes from another document.
            Me.mvarQueryDocument = value
        End Set
    End Property

    ''' <summary>
    ''' The body is empty, so the measure passed ByRef is not changed.
    ''' </summary>
    Public Sub SetMeasureDisplayType(ByRef m As QueryMeasure) Implements IQueryTableStyle.SetMeasureDisplayType

    End Sub

    Public Function GetValue(Of T)(key As String) As T Implements IQueryTableStyle.GetValue
        ' Nothing converts to the default of T, so GetValue(Of Integer) returns 0 and GetValue(Of
        ' String) returns Nothing for any key.
        Return Nothing
    End Function

    ''' <summary>
    ''' The body is empty, so the key and value are discarded and nothing is saved.
    ''' </summary>
    Public Sub SetValue(key As String, value As Object) Implements IQueryTableStyle.SetValue
    End Sub

    ''' <summary>
    ''' The body is empty, so no value is removed.
    ''' </summary>
    Public Sub RemoveValue(key As String) Implements IQueryTableStyle.RemoveValue
    End Sub
End Class
