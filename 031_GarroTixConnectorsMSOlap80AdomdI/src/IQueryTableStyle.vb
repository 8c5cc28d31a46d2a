' Describes a query table's look as style strings, one per region: headers, data, empty area, and
' the summary rows and columns. It adds exception members with their own maximum and minimum
' styles, measure styles, the parameter MDX text and the header lengths. It also gives the
' document the style is saved in and a key-value store for other settings. IStyle's SetStyle and
' GetStyle reach styles by name beside these typed properties.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

''' <summary>
''' IQueryBase inherits IQueryDisplayMode as well. An interface reached by two paths is still one
''' interface, implemented once.
''' </summary>
Public Interface IQueryTableStyle
    Inherits IStyle, IQueryDisplayMode

#Region " Properties "

    Property QuerySubtotalStyle As String
    Property QueryAverageBottomStyle As String
    Property QueryTableRowHeaderStyle As String
    Property QueryTableExtraRowHeaderStyle As String
    Property QueryTableExtraColumnHeaderStyle As String
    Property QueryTableEmptyAreaStyle As String
    Property QueryTableDataStyle As String
    Property QueryTableColumnHeaderStyle As String
    ''' <summary>
    ''' Sums, rank, both percent kinds and difference each have Right, RightBottom and Bottom
    ''' styles. Average has the same three, but its Bottom style is declared above, with the
    ''' subtotal style.
    ''' </summary>
    Property QuerySumsRightStyle As String
    Property QuerySumsRightBottomStyle As String
    Property QuerySumsBottomStyle As String
    Property QueryRankRightStyle As String
    Property QueryRankRightBottomStyle As String
    Property QueryRankBottomStyle As String
    Property QueryPercentInSetRightStyle As String
    Property QueryPercentInSetRightBottomStyle As String
    Property QueryPercentInSetBottomStyle As String
    Property QueryPercentInSeriesRightStyle As String
    Property QueryPercentInSeriesRightBottomStyle As String
    Property QueryPercentInSeriesBottomStyle As String
    Property QueryMinStyle As String
    Property QueryMaxStyle As String
    Property QueryDifferenceRightStyle As String
    Property QueryDifferenceRightBottomStyle As String
    Property QueryDifferenceBottomStyle As String
    Property QueryAverageRightStyle As String
    Property QueryAverageRightBottomStyle As String
    ''' <summary>
    ''' QueryMeasureStyles, IsMeasureStyleDefined and the three measure style methods repeat
    ''' IMeasureStyle's signatures exactly. IQueryBase inherits both interfaces, so one implementing
    ''' member can serve both declarations.
    ''' </summary>
    ReadOnly Property QueryMeasureStyles As QueryMeasureStyles
    Property QueryTableRowHeaderLength As Integer
    Property QueryTableColumnHeaderLength As Integer
    ReadOnly Property QueryExceptions As QueryExceptions
    Property QueryStyleType_Table As String
    ReadOnly Property IsExceptionDefined As Boolean
    ReadOnly Property IsMeasureStyleDefined As Boolean
    ''' <summary>
    ''' The document the style is saved in; implementations may also let it be set.
    ''' </summary>
    ReadOnly Property QueryDocument As GarroTix.Orion.Core.CubePlayerXmlDocument

#End Region

#Region " Methods "

    ''' <summary>
    ''' Adds Member\Measure in the exceptional members (MemberProperty "_exception_style" exists).
    ''' </summary>
    ''' <param name="MyMember"></param>
    ''' <param name="MyMaxStyle"></param>
    ''' <param name="MyMinStyle"></param>
    ''' <param name="MyReCreate"></param>
    ''' <param name="mySave"></param>
    ''' <param name="UzmiM"></param>
    ''' <remarks></remarks>
    Sub AddExceptionMember(ByVal MyMember As QueryMeasure, ByVal MyMaxStyle As String, ByVal MyMinStyle As String, Optional ByVal MyReCreate As Boolean = False, Optional ByVal mySave As Boolean = False, Optional ByVal UzmiM As String = "")

    ''' <summary>
    ''' Remove all exceptional memebers
    ''' </summary>
    ''' <param name="mySave"></param>
    ''' <remarks></remarks>
    Sub RemoveExceptions(Optional ByVal mySave As Boolean = True)

    ''' <summary>
    ''' Return the MDX command.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetParameterMdx() As String

    ''' <summary>
    ''' Set Paramter MDX Command.
    ''' </summary>
    ''' <param name="MyMdx"></param>
    ''' <remarks></remarks>
    Sub SetParametersMdx(ByVal MyMdx As String)

    Sub AddMeasureStyles(ByRef MyMembers As QueryMeasures)
    Sub RemoveMeasureStyle(Optional ByVal mySave As Boolean = True)
    Overloads Sub PrepareMeasureStyles(ByRef MyMembers As QueryMeasures)

    ''' <summary>
    ''' Like AddMeasureStyles and PrepareMeasureStyles, this takes its argument ByRef. An
    ''' implementation may therefore replace the caller's variable, not just change the measure it
    ''' refers to.
    ''' </summary>
    Sub SetMeasureDisplayType(ByRef m As QueryMeasure)

    ''' <summary>
    ''' The caller picks T at each call, while SetValue accepts any Object. Nothing here ties the
    ''' type stored under a key to the type later asked for.
    ''' </summary>
    Function GetValue(Of T)(ByVal key As String) As T

    Sub SetValue(ByVal key As String, ByVal value As Object)

    Sub RemoveValue(ByVal key As String)

#End Region

End Interface
