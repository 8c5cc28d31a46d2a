' Keeps one saved step of a query's history: a node in the parent query's XML document with the
' MDX text, the drill operation that produced the step, and many table, graph and measure style
' nodes, plus timings held in memory and the parent's query exceptions taken at construction.
' Property setters write to those XML nodes and then save the parent's whole QueryDocument to
' Parent.ItemFile, so every assignment is a file write. The tooltip getters build and cache a text
' block from the parent's server, database, cube and source names and this step's five timings,
' padding localized labels to one width so the colons line up. ShortTooltip also follows the
' language chosen on the main form through reflection, pushing the matching culture into the
' shared localization resources before its cache is rebuilt.
#Region "Imports"

Imports System.Globalization

Imports GarroTix.Utility

Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Parser


#End Region

''' <summary>
''' Summary description for QueryHistory.
''' </summary>
Partial Public Class QueryHistory
    Inherits BaseObject
    Implements IQueryStatistics, IQueryTableStyle, IQueryDisplayMode, Server.ILocalization

#Region "Parent subs"

    ''' <summary>
    ''' Builds an empty history step for MyParent; the XML constructor chains here, so both ways of
    ''' creating a step get their own exception and measure style collections. The drill type passed
    ''' in goes only to the field, while the InternalDrillType getter reads the XML attribute
    ''' instead.
    ''' </summary>
    Public Sub New(ByVal MyParent As QueryBase, Optional ByVal MyInternalDrillType As InternalDrillTypeEnum = InternalDrillTypeEnum.UnKnown)
        MyBase.New()

        'for sure
        mvarObjectType = ObjectTypeEnum.QueryHistory

        'pridruzujem parent
        mvarParent = MyParent
        mvarInternalDrillType = MyInternalDrillType

        'inicijaliziram vremena parsanja, izvrsavanja, prepare grid-a i display-a
        mvarQueryParseTime = 0
        mvarQueryExecutionTime = 0
        mvarQueryPrepareGridTime = 0
        mvarQueryDisplayTime = 0
        mvarQueryPrepareDataTime = 0

        'dodam exceptione
        Dim QueryException As QueryException

        ' Each step gets its own list objects, so adding to one step's lists does not touch
        ' another step's.
        mvarQueryExceptions = New QueryExceptions
        mvarQueryMeasureStyles = New QueryMeasureStyles

        ' Each parent exception goes through Poly.Clone before it is added, so the list holds what
        ' the parent had at construction; exceptions added to or removed from the parent later do
        ' not appear here.
        For Each QueryException In MyParent.QueryExceptions
            mvarQueryExceptions.Add(Poly.Clone(QueryException))
        Next

    End Sub

    ''' <summary>
    ''' Loads a step from an existing XML element. The chained call runs first with the drill type
    ''' left at UnKnown, then the root is stored, and InitialiseDocument is called only after
    ''' mvarItemRoot has been assigned.
    ''' </summary>
    Public Sub New(ByVal MyParent As QueryBase, ByVal MyItemRoot As System.Xml.XmlElement)
        Me.New(MyParent)

        mvarItemRoot = MyItemRoot
        InitialiseDocument()

    End Sub

#End Region

#Region "Clone sub"

    ''' <summary>
    ''' Makes a new step for the same parent through the first constructor, so the copy has no
    ''' mvarItemRoot, zero timings, and exceptions taken from the parent's current list rather than
    ''' from this step's list. Because Shadows is used, callers holding a BaseObject reference reach
    ''' the base Clone instead of this one.
    ''' </summary>
    Public Shadows Function Clone() As QueryHistory

        ' The drill type passed is the field, which can differ from the XML attribute that the
        ' InternalDrillType getter returns.
        Dim NewQueryHistory As New QueryHistory(mvarParent, mvarInternalDrillType)

        NewQueryHistory.ShortName = ShortName
        NewQueryHistory.ItemUniqueName = ItemUniqueName
        NewQueryHistory.FriendlyName = FriendlyName
        ' GetItemName runs only after all three names are set on the copy.
        NewQueryHistory.GetItemName()

        NewQueryHistory.TableOperationsBaseMDX = TableOperationsBaseMDX
        NewQueryHistory.TableOperationsListPacked = TableOperationsListPacked

        ' The MDX text is handed over last, after the names and table operation values are in
        ' place.
        NewQueryHistory.CreateXMLNode(MdxCommand)

        Return NewQueryHistory

    End Function

#End Region

#Region "Query History fields"

    ''' <summary>
    ''' Owning query given to the constructor; Clone hands the same parent to the copy.
    ''' </summary>
    Protected mvarParent As QueryBase
    ''' <summary>
    ''' Assigned by the XML constructor; the constructor that Clone uses does not assign it.
    ''' </summary>
    Protected mvarItemRoot As System.Xml.XmlElement
    Protected mvarItemMdxCommand As System.Xml.XmlElement
    ''' <summary>
    ''' CDATA node behind MdxCommand; when it is Nothing the getter returns an empty string, but the
    ''' setter needs it to exist.
    ''' </summary>
    Protected mvarItemMdxCommandCData As System.Xml.XmlCDataSection
    Protected mvarItemComments As System.Xml.XmlElement
    ''' <summary>
    ''' Node whose first attribute, named value, holds the drill type name that InternalDrillType
    ''' reads and writes.
    ''' </summary>
    Protected mvarItemDrillType As System.Xml.XmlElement
    Protected mvarItemGraphType As System.Xml.XmlElement
    Protected mvarItemTableDisplayMode As System.Xml.XmlElement
    Protected mvarItemTableResultsDisplay As System.Xml.XmlElement
    ''' <summary>
    ''' Style nodes for each table area and each summary kind; most summary kinds have separate
    ''' right, bottom and right-bottom nodes, while max, min, exceptions and subtotal have one node
    ''' each.
    ''' </summary>
    Protected mvarItemQueryTableRowHeaderStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableColumnHeaderStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableExtraRowHeaderStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableExtraColumnHeaderStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableDataStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableEmptyAreaStyle As System.Xml.XmlElement
    Protected mvarItemQuerySumsRightStyle As System.Xml.XmlElement
    Protected mvarItemQuerySumsBottomStyle As System.Xml.XmlElement
    Protected mvarItemQuerySumsRightBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryPercentInSetRightStyle As System.Xml.XmlElement
    Protected mvarItemQueryPercentInSetBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryPercentInSetRightBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryPercentInSeriesRightStyle As System.Xml.XmlElement
    Protected mvarItemQueryPercentInSeriesBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryPercentInSeriesRightBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryMaxStyle As System.Xml.XmlElement
    Protected mvarItemQueryMinStyle As System.Xml.XmlElement
    Protected mvarItemQueryAverageRightStyle As System.Xml.XmlElement
    Protected mvarItemQueryAverageBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryAverageRightBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryRankRightStyle As System.Xml.XmlElement
    Protected mvarItemQueryRankBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryRankRightBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryDifferenceRightStyle As System.Xml.XmlElement
    Protected mvarItemQueryDifferenceBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryDifferenceRightBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryExceptionsStyle As System.Xml.XmlElement
    Protected mvarItemQuerySubtotalStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableRowHeaderLength As System.Xml.XmlElement
    Protected mvarItemQueryTableColumnHeaderLength As System.Xml.XmlElement

    ''' <summary>
    ''' The five timings start at zero and appear in both tooltips in this order: parse, execution,
    ''' prepare grid, display, prepare data. The tooltip getters can overwrite mvarQueryDisplayTime
    ''' with the parent's display time.
    ''' </summary>
    Protected mvarQueryParseTime As Double
    Protected mvarQueryExecutionTime As Double
    Protected mvarQueryPrepareGridTime As Double
    Protected mvarQueryDisplayTime As Double
    Protected mvarQueryPrepareDataTime As Double

    ''' <summary>
    ''' Filled from the parent's exceptions in the constructor.
    ''' </summary>
    Protected mvarQueryExceptions As QueryExceptions

    Protected mvarItemMeasurePosition As System.Xml.XmlElement
    Protected mvarItemAkBool As System.Xml.XmlElement
    Protected mvarIsPivottable As System.Xml.XmlElement
    Protected mvarItemAkString As System.Xml.XmlElement

#End Region

#Region "Query History properties"

    ''' <summary>
    ''' Set by the constructor and by the setter below; the getter does not read it.
    ''' </summary>
    Protected mvarInternalDrillType As InternalDrillTypeEnum
    Public Property InternalDrillType() As InternalDrillTypeEnum
        Get

            ' Each guard below returns UnKnown: no node, no attributes, a first attribute not
            ' named value (even if a value attribute comes later), or a blank value. For example,
            ' value="DrillUpSet" returns DrillUpSet, while value=" " returns UnKnown.
            Dim StringInternalDrillType As String

            'ako nemam node zbog necega
            If mvarItemDrillType Is Nothing Then Return InternalDrillTypeEnum.UnKnown
            'ako nemam atribute
            If mvarItemDrillType.Attributes.Count <= 0 Then Return InternalDrillTypeEnum.UnKnown
            'ako nemam value
            If mvarItemDrillType.Attributes(0).Name <> "value" Then Return InternalDrillTypeEnum.UnKnown
            'ako nemam na tom attribute-a value
            If mvarItemDrillType.Attributes(0).Value Is Nothing Then Return InternalDrillTypeEnum.UnKnown
            'ako nemam stavljeno
            If mvarItemDrillType.Attributes(0).Value.Trim = "" Then Return InternalDrillTypeEnum.UnKnown

            'return value
            StringInternalDrillType = mvarItemDrillType.Attributes(0).Value

            ' The text must equal the enum name given by ToString, which is how the setter writes
            ' it, so a listed member written by the setter reads back as the same member; any
            ' other text, such as a misspelled name, falls through to UnKnown at the end.
            If StringInternalDrillType = InternalDrillTypeEnum.UnKnown.ToString Then
                Return InternalDrillTypeEnum.UnKnown
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownCell.ToString Then
                Return InternalDrillTypeEnum.DrillDownCell
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownSet.ToString Then
                Return InternalDrillTypeEnum.DrillDownSet
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownSetMore.ToString Then
                Return InternalDrillTypeEnum.DrillDownSetMore
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownLevel.ToString Then
                Return InternalDrillTypeEnum.DrillDownLevel
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownLevelMore.ToString Then
                Return InternalDrillTypeEnum.DrillDownLevelMore
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownLevelExtended.ToString Then
                Return InternalDrillTypeEnum.DrillDownLevelExtended
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownLevelExtendedMore.ToString Then
                Return InternalDrillTypeEnum.DrillDownLevelExtendedMore
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownMember.ToString Then
                Return InternalDrillTypeEnum.DrillDownMember
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownMemberMore.ToString Then
                Return InternalDrillTypeEnum.DrillDownMemberMore
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownMemberExtended.ToString Then
                Return InternalDrillTypeEnum.DrillDownMemberExtended
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillDownMemberExtendedMore.ToString Then
                Return InternalDrillTypeEnum.DrillDownMemberExtendedMore
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillUpCell.ToString Then
                Return InternalDrillTypeEnum.DrillUpCell
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillUpLevel.ToString Then
                Return InternalDrillTypeEnum.DrillUpLevel
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillUpLevelMore.ToString Then
                Return InternalDrillTypeEnum.DrillUpLevelMore
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillUpMember.ToString Then
                Return InternalDrillTypeEnum.DrillUpMember
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillUpMemberMore.ToString Then
                Return InternalDrillTypeEnum.DrillUpMemberMore
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillUpSet.ToString Then
                Return InternalDrillTypeEnum.DrillUpSet
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.DrillUpSetMore.ToString Then
                Return InternalDrillTypeEnum.DrillUpSetMore
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.FilterMember.ToString Then
                Return InternalDrillTypeEnum.FilterMember
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.FilterMemberMore.ToString Then
                Return InternalDrillTypeEnum.FilterMemberMore
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.ChangeAxis.ToString Then
                Return InternalDrillTypeEnum.ChangeAxis
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.SameAsParent.ToString Then
                Return InternalDrillTypeEnum.SameAsParent
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.ExceptionAki.ToString Then
                Return InternalDrillTypeEnum.ExceptionAki
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.GoFirst.ToString Then
                Return InternalDrillTypeEnum.GoFirst
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.GoLast.ToString Then
                Return InternalDrillTypeEnum.GoLast
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.GoNext.ToString Then
                Return InternalDrillTypeEnum.GoNext
            ElseIf StringInternalDrillType = InternalDrillTypeEnum.GoPrevious.ToString Then
                Return InternalDrillTypeEnum.GoPrevious
            Else
                Return InternalDrillTypeEnum.UnKnown

            End If

        End Get
        Set(ByVal value As InternalDrillTypeEnum)
            ' Needs mvarItemDrillType to exist. The field and the attribute are both updated
            ' before the save, and because each assignment saves the whole parent document,
            ' setting several properties in a row writes the file once per property.
            mvarInternalDrillType = value
            mvarItemDrillType.SetAttribute("value", value.ToString)

            'save to the file
            Parent.QueryDocument.Save(Parent.ItemFile)
        End Set
    End Property

    ''' <summary>
    ''' The setter needs the CDATA node to exist and, like InternalDrillType, saves the whole parent
    ''' document after each assignment.
    ''' </summary>
    Public Property MdxCommand() As String
        Get

            ' Returns an empty string, never Nothing, when the CDATA node is missing or empty,
            ' because VB's = treats Nothing and "" as equal; otherwise it returns the node's text
            ' unchanged.
            Dim ReturnValue As String = ""

            'ako nemam mdx command cdata section onda sam gotov
            If mvarItemMdxCommandCData Is Nothing Then Return ReturnValue
            'ako je ista prazno
            If mvarItemMdxCommandCData.Value = "" Then Return ReturnValue

            'return-am value iz mdx command cdata section
            ReturnValue = mvarItemMdxCommandCData.Value
            Return ReturnValue

        End Get
        Set(ByVal value As String)
            'stavim value u cdata section
            mvarItemMdxCommandCData.Value = value

            'save to the file
            Parent.QueryDocument.Save(Parent.ItemFile)
        End Set
    End Property

#End Region

#Region "ShortTooltip and LongTooltip"

    ''' <summary>
    ''' Builds and caches a multi-line block: server, database and cube, then the parent's item name
    ''' when it is not empty, a dashed rule, and the five timings. The text is rebuilt only while
    ''' mvarLongTooltip is empty, so changed names or timings do not show until the cache is
    ''' cleared. This getter does not check the selected language, so a language change does not
    ''' clear this cache.
    ''' </summary>
    Public Overrides ReadOnly Property LongTooltip() As String
        Get

            'This is a read-only property that returns a string value representing more detailed description or info
            'about item that can be used on-screen for showing user likely as context sensitive tool-tip.

            Dim ShortToolTipText() As String

            ' When the parent's display time differs, the cache is cleared only if the parent is a
            ' QueryEditor holding exactly one history. For example, with the parent at 1.25, this
            ' step at 0 and one history, the step takes 1.25 and rebuilds; with two or more
            ' histories it keeps its own time and its cached text.
            If Parent.QueryDisplayTime <> mvarQueryDisplayTime Then

                'iznimka
                If TypeOf (Parent) Is QueryEditor Then
                    Dim MyQueryEditor As QueryEditor = CType(Parent, QueryEditor)

                    'ako je to history koji nije uceltno napunjen => nemam prava ispisivati nesto krivo => dakle ga skroz ispisi popuni

                    If MyQueryEditor.QueryHistories.Count = 1 Then
                        mvarQueryDisplayTime = Parent.QueryDisplayTime
                        mvarLongTooltip = ""
                    End If

                End If

            End If

            'ako nemam short tooltip onda ga moram kreirati
            If mvarLongTooltip = "" Then

                'prvo dohvatim kratki tool tip
                ShortToolTipText = ReturnCorrectedToolTipTExt()

                'ako sam dobio po meni ispravan stringic onda ide multilanguage
                If ShortToolTipText.Length = 9 Then

                    ' Nine entries means every localized label came through, already padded to
                    ' equal width so the colons line up; index 3 is the source label.
                    mvarLongTooltip = ShortToolTipText(0) & ": " & Parent.ServerName & vbNewLine
                    mvarLongTooltip &= ShortToolTipText(1) & ": " & Parent.DatabaseName & vbNewLine
                    mvarLongTooltip &= ShortToolTipText(2) & ": " & Parent.CubeName & vbNewLine

                    If Not Parent Is Nothing Then
                        If Parent.ItemName <> "" Then
                            mvarLongTooltip &= ShortToolTipText(3) & ": " & Parent.ItemName & vbNewLine
                        End If
                    End If

                    mvarLongTooltip &= "--------------------------" & vbNewLine

                    ' Double.ToString uses the current thread culture, so the decimal separator
                    ' follows that culture and not the selected language.
                    mvarLongTooltip &= ShortToolTipText(4) & ": " & mvarQueryParseTime.ToString & vbNewLine
                    mvarLongTooltip &= ShortToolTipText(5) & ": " & mvarQueryExecutionTime.ToString & vbNewLine
                    mvarLongTooltip &= ShortToolTipText(6) & ": " & mvarQueryPrepareGridTime.ToString & vbNewLine
                    mvarLongTooltip &= ShortToolTipText(7) & ": " & mvarQueryDisplayTime.ToString & vbNewLine
                    mvarLongTooltip &= ShortToolTipText(8) & ": " & mvarQueryPrepareDataTime.ToString

                Else

                    ' Fallback with fixed English labels and no padding, used whenever the label
                    ' array does not have exactly nine entries, for example when a localized
                    ' string itself contains || and the split yields extra pieces.
                    mvarLongTooltip = "Server : " & Parent.ServerName & vbNewLine
                    mvarLongTooltip &= "Database : " & Parent.DatabaseName & vbNewLine
                    mvarLongTooltip &= "Cube : " & Parent.CubeName & vbNewLine

                    If Not Parent Is Nothing Then
                        If Parent.ItemName <> "" Then
                            mvarLongTooltip &= "Source : " & Parent.ItemName & vbNewLine
                        End If
                    End If

                    mvarLongTooltip &= "--------------------------" & vbNewLine

                    mvarLongTooltip &= "Parse time : " & mvarQueryParseTime.ToString & vbNewLine
                    mvarLongTooltip &= "Execution time : " & mvarQueryExecutionTime.ToString & vbNewLine
                    mvarLongTooltip &= "Prepare time : " & mvarQueryPrepareGridTime.ToString & vbNewLine
                    mvarLongTooltip &= "Display time : " & mvarQueryDisplayTime.ToString & vbNewLine
                    mvarLongTooltip &= "Prepar Data time : " & mvarQueryPrepareDataTime.ToString

                End If

            End If

            'Standard returns value
            Return mvarLongTooltip

        End Get
    End Property

    ''' <summary>
    ''' Produces the same text as LongTooltip, cached separately in mvarShortTooltip, but first
    ''' syncs the language with the main form so that a language switch rebuilds the text with the
    ''' new labels.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get

            'This is a read-only property that returns a string value representing some brief description or info
            'about item that can be used on-screen for showing user likely as tool-tip.

            'added dynamic localization usage
            Try

                ' Looks up the open form named FormMain and reads its SelectedLanguage property
                ' through reflection. Any failure here, such as the form not being open, the
                ' property missing or the cast failing, is swallowed and leaves the language and
                ' the cache as they were.
                Dim Form As Form
                'dohvatiti objekt
                Form = Application.OpenForms("FormMain")
                'dohvatiti property iz nje
                Dim pro As Reflection.PropertyInfo = Form.GetType.GetProperty("SelectedLanguage")
                'dohvatiti item iz prop
                Dim value As Object = pro.GetValue(Form, Nothing)
                'convertirati objekt u neki tip
                Dim SelectedLanguage As LanguageEnum = DirectCast(value, LanguageEnum)

                'if language is not changed don't reset
                If SelectedLanguage <> Me.SelectedLanguage Then
                    ' Setting the property computes mvarCulture, which is then assigned to the
                    ' resources' shared Culture, so every later lookup from those resources uses
                    ' it; clearing the cache makes the block below rebuild with the new labels.
                    Me.SelectedLanguage = SelectedLanguage
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If

            Catch ex As Exception

            End Try

            ' Same display-time check as in LongTooltip, but it clears only mvarShortTooltip.
            If Parent.QueryDisplayTime <> mvarQueryDisplayTime Then
                'iznimka
                If TypeOf (Parent) Is QueryEditor Then
                    Dim MyQueryEditor As QueryEditor = CType(Parent, QueryEditor)

                    'ako je to history koji nije uceltno napunjen => nemam prava ispisivati nesto krivo => dakle ga skroz ispisi popuni

                    If MyQueryEditor.QueryHistories.Count = 1 Then
                        mvarQueryDisplayTime = Parent.QueryDisplayTime
                        mvarShortTooltip = ""
                    End If

                End If

            End If

            'ako nemam short tooltip onda ga moram kreirati
            If mvarShortTooltip = "" Then

                'prvo dohvatim kratki tool tip
                Dim ShortToolTipText() As String = ReturnCorrectedToolTipTExt()

                'ako sam dobio po meni ispravan stringic onda ide multilanguage
                If ShortToolTipText.Length = 9 Then

                    ' Same layout and index order as the localized branch of LongTooltip.
                    mvarShortTooltip = ShortToolTipText(0) & ": " & Parent.ServerName & vbNewLine
                    mvarShortTooltip &= ShortToolTipText(1) & ": " & Parent.DatabaseName & vbNewLine
                    mvarShortTooltip &= ShortToolTipText(2) & ": " & Parent.CubeName & vbNewLine

                    If Not Parent Is Nothing Then
                        If Parent.ItemName <> "" Then
                            mvarShortTooltip &= ShortToolTipText(3) & ": " & Parent.ItemName & vbNewLine
                        End If
                    End If

                    mvarShortTooltip &= "--------------------------" & vbNewLine

                    mvarShortTooltip &= ShortToolTipText(4) & ": " & mvarQueryParseTime.ToString & vbNewLine
                    mvarShortTooltip &= ShortToolTipText(5) & ": " & mvarQueryExecutionTime.ToString & vbNewLine
                    mvarShortTooltip &= ShortToolTipText(6) & ": " & mvarQueryPrepareGridTime.ToString & vbNewLine
                    mvarShortTooltip &= ShortToolTipText(7) & ": " & mvarQueryDisplayTime.ToString & vbNewLine
                    mvarShortTooltip &= ShortToolTipText(8) & ": " & mvarQueryPrepareDataTime.ToString

                Else

                    ' Same English fallback as in LongTooltip, used under the same nine-entry
                    ' rule.
                    mvarShortTooltip = "Server : " & Parent.ServerName & vbNewLine
                    mvarShortTooltip &= "Database : " & Parent.DatabaseName & vbNewLine
                    mvarShortTooltip &= "Cube : " & Parent.CubeName & vbNewLine

                    If Not Parent Is Nothing Then
                        If Parent.ItemName <> "" Then
                            mvarShortTooltip &= "Source : " & Parent.ItemName & vbNewLine
                        End If
                    End If

                    mvarShortTooltip &= "--------------------------" & vbNewLine

                    mvarShortTooltip &= "Parse time : " & mvarQueryParseTime.ToString & vbNewLine
                    mvarShortTooltip &= "Execution time : " & mvarQueryExecutionTime.ToString & vbNewLine
                    mvarShortTooltip &= "Prepare time : " & mvarQueryPrepareGridTime.ToString & vbNewLine
                    mvarShortTooltip &= "Display time : " & mvarQueryDisplayTime.ToString & vbNewLine
                    mvarShortTooltip &= "Prepar Data time : " & mvarQueryPrepareDataTime.ToString

                End If

            End If

            'Standard returns value
            Return mvarShortTooltip

        End Get
    End Property

    ''' <summary>
    ''' Returns the nine tooltip labels, each padded on the right to one width: two spaces plus the
    ''' gap to the longest label. The labels are joined with || and split again, so a label
    ''' containing || raises the count above nine and the callers switch to their English fallback.
    ''' Any exception is swallowed and ReturnArray is returned as it stands at that point.
    ''' </summary>
    Private Function ReturnCorrectedToolTipTExt() As String()

        Dim ReturnArray() As String = Nothing

        Try

            Dim ReturnValue As String = _
            My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME & "||" & _
            My.Resources.CubePlayerLocalization.Z00001_DATABASE_NAME & "||" & _
            My.Resources.CubePlayerLocalization.Z00001_CUBE_NAME & "||" & _
            My.Resources.CubePlayerLocalization.Z00002_SOURCE & "||" & _
            My.Resources.CubePlayerLocalization.Z00002_PARSE_TIME & "||" & _
            My.Resources.CubePlayerLocalization.Z00002_EXECUTION_TIME & "||" & _
            My.Resources.CubePlayerLocalization.Z00002_PREPARE_TIME & "||" & _
            My.Resources.CubePlayerLocalization.Z00002_DISPLAY_TIME & "||" & _
            My.Resources.CubePlayerLocalization.Z00002_PREPARE_TIME_DATA

            Dim longestString As String = ""
            Dim Item As String

            ' Splits on the same separator used to join, giving one entry per resource string.
            ReturnArray = Split(ReturnValue, "||")

            ' Keeps the last label of the greatest length; ties do not matter because only its
            ' length is used.
            For Each Item In ReturnArray
                If Item.Length < longestString.Length Then
                Else
                    longestString = Item
                End If
            Next


            Dim longestlength As Integer = 0
            Dim sp As String = ""

            Dim s As String = "  "
            For i = 0 To ReturnArray.Length - 1

                ' For example, with Server (6 characters) and Database (8) as labels, the longest
                ' is 8, so Server gets 2+2 spaces and Database gets 2, and both end at 10
                ' characters.
                longestlength = longestString.Length - ReturnArray(i).Length
                s = "  "

                For j = 0 To longestlength - 1
                    s &= " "
                Next

                ' Entries are replaced in place, so the array returned holds the padded labels.
                ReturnArray(i) = ReturnArray(i) & s

            Next

        Catch ex As Exception

        End Try

        Return ReturnArray

    End Function

#End Region

#Region "Query History private nodes"

    ''' <summary>
    ''' XML nodes for table operation data and for the use of cell properties; Clone copies the
    ''' TableOperationsBaseMDX and TableOperationsListPacked property values to the new step.
    ''' </summary>
    Protected mvarItemTableOperationsListPacked As System.Xml.XmlElement

    Protected mvarTableOperationsBaseMDX As System.Xml.XmlElement

    Protected mvarItemUseCellProperties As System.Xml.XmlElement

#End Region

#Region "Localization: ILocalization Implementation"

    ''' <summary>
    ''' The setter only does work when the language actually changes. Because the default is
    ''' English, mvarCulture stays Nothing until another language is chosen, and while it is
    ''' Nothing the resources follow the thread's UI culture.
    ''' </summary>
    Public Property SelectedLanguage() As LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As LanguageEnum)
            If mvarSelectedLanguage <> value Then
                mvarSelectedLanguage = value
                ' The CurrentCulture assignment is replaced at once by the next line, so the first
                ' change away from the default always goes through CreateSpecificCulture("")
                ' before the Select picks a language.
                If mvarCulture Is Nothing Then
                    mvarCulture = CultureInfo.CurrentCulture
                    mvarCulture = CultureInfo.CreateSpecificCulture("")
                End If
                ' Values not listed keep whatever mvarCulture held before. The setter only stores
                ' the culture; ShortTooltip is where it reaches the resources. For example, going
                ' from Croatian back to English replaces hr-HR with the same culture created on
                ' the first change.
                Select Case mvarSelectedLanguage
                    'Standard
                    Case LanguageEnum.English
                        mvarCulture = CultureInfo.CreateSpecificCulture("")
                        'Additional
                    Case LanguageEnum.Croatian
                        mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German
                        mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish
                        mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")

                End Select

            End If
        End Set
    End Property
    ''' <summary>
    ''' Required by Server.ILocalization; it has no body, so calling it changes neither the language
    ''' nor the cached tooltips.
    ''' </summary>
    Public Sub ResetLocalization() Implements Server.ILocalization.ResetLocalization

    End Sub

    ''' <summary>
    ''' Starts at English, so assigning English first does nothing and mvarCulture stays Nothing.
    ''' </summary>
    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.English
    Private mvarCulture As CultureInfo

#End Region

#Region "Standard style"

    Private FirstRun As Boolean = True

    ''' <summary>
    ''' XML nodes for the table and graph style types and for the measure and member styles.
    ''' </summary>
    Protected mvarItemQueryStyleType_Table As System.Xml.XmlElement
    Protected mvarItemQueryStyleType_Graph As System.Xml.XmlElement
    Protected mvarItemQueryMeasuresStyle As System.Xml.XmlElement
    Protected mvarItemQueryMembersStyle As System.Xml.XmlElement
    ''' <summary>
    ''' Created empty by the constructor for every step, including those Clone makes.
    ''' </summary>
    Protected mvarQueryMeasureStyles As QueryMeasureStyles

#End Region

End Class
