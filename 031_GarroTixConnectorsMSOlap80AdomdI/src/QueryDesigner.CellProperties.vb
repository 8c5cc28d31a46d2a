' Exposes query-designer settings stored as "value" attributes on XML elements held in fields, and
' writes the selected cube view into the query document. Each property getter runs the same chain
' of checks on its element and falls back to a default. Each setter writes the attribute and
' immediately saves the whole QueryDocument to mvarItemFile, so every assignment is a disk write.
' The Boolean getters treat any non-empty text other than FALSE as True; the string getters return
' the literal "DA" when the element or its attributes are absent and "" when the first attribute
' is not a usable "value". AddCubeView copies SelectedCubeView into attributes on the first Cube
' element and rebuilds or drops a CachedCubeView child, without saving.
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Xml

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BraneObjects
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryContext
Imports GarroTix.Common.Licensing.Licensing


Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements ILocalization

#Region "Member Declarations"

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Reads its flag from the first attribute of mvarDoWeHaveSum. Only Attributes(0) is examined,
    ''' so an element whose "value" attribute is not first reads as False even if that attribute
    ''' holds "true".
    ''' </summary>
    Public Property DoWeHaveSum() As Boolean
        Get
            ' Every early exit below yields False, so a missing element, an element without
            ' attributes, a differently named first attribute or a blank value all mean no.
            If mvarDoWeHaveSum Is Nothing Then
                Return False
            ElseIf mvarDoWeHaveSum.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarDoWeHaveSum.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarDoWeHaveSum.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarDoWeHaveSum.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                ' The comparison is case-insensitive after ToUpper: "true" and "True" give True,
                ' "false" gives False, and any other text such as "yes" or "0" falls to Case Else
                ' and also gives True.
                Select Case mvarDoWeHaveSum.Attributes(0).Value.ToUpper
                    Case "TRUE"
                        Return True
                    Case "FALSE"
                        Return False
                    Case Else
                        Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' XmlConvert.ToString writes lowercase "true" or "false", which the getter reads back
            ' through the TRUE and FALSE cases, so a set followed by a get round-trips. The setter
            ' needs mvarDoWeHaveSum to be non-Nothing; unlike the getter it has no fallback.
            mvarDoWeHaveSum.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            ' Saving after every assignment means that setting several properties in a row
            ' rewrites the file once per property.
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same read rules as DoWeHaveSum, applied to mvarDoWeHaveAverage: blank or missing reads
    ''' False, FALSE reads False, any other non-empty text reads True.
    ''' </summary>
    Public Property DoWeHaveAverage() As Boolean
        Get
            If mvarDoWeHaveAverage Is Nothing Then
                Return False
            ElseIf mvarDoWeHaveAverage.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarDoWeHaveAverage.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarDoWeHaveAverage.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarDoWeHaveAverage.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Select Case mvarDoWeHaveAverage.Attributes(0).Value.ToUpper
                    Case "TRUE"
                        Return True
                    Case "FALSE"
                        Return False
                    Case Else
                        Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarDoWeHaveAverage.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same read and write rules as DoWeHaveSum, on mvarIsPivotTable.
    ''' </summary>
    Public Property IsPivotTable() As Boolean
        Get
            If mvarIsPivotTable Is Nothing Then
                Return False
            ElseIf mvarIsPivotTable.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarIsPivotTable.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarIsPivotTable.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarIsPivotTable.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Select Case mvarIsPivotTable.Attributes(0).Value.ToUpper
                    Case "TRUE"
                        Return True
                    Case "FALSE"
                        Return False
                    Case Else
                        Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarIsPivotTable.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same read and write rules as DoWeHaveSum, on mvarIsMixedTable.
    ''' </summary>
    Public Property IsMixedTable() As Boolean
        Get
            If mvarIsMixedTable Is Nothing Then
                Return False
            ElseIf mvarIsMixedTable.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarIsMixedTable.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarIsMixedTable.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarIsMixedTable.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Select Case mvarIsMixedTable.Attributes(0).Value.ToUpper
                    Case "TRUE"
                        Return True
                    Case "FALSE"
                        Return False
                    Case Else
                        Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarIsMixedTable.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the CELL_ properties below, every fallback here is "", so a caller cannot tell a
    ''' missing element from a blank value.
    ''' </summary>
    Public Property AkString() As String
        Get
            If mvarItemAkString Is Nothing Then
                Return ""
            ElseIf mvarItemAkString.Attributes.Count <= 0 Then
                Return ""
            ElseIf mvarItemAkString.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarItemAkString.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarItemAkString.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                ' The stored text is returned untrimmed. Trim is only used to test for blankness,
                ' so " abc " comes back with its spaces.
                Return mvarItemAkString.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            ' Value is written as given. Setting "" stores an empty attribute, which the getter
            ' then reports as "".
            mvarItemAkString.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' There are two distinct defaults. A missing element, or one with no attributes, returns "DA";
    ''' an element whose first attribute is misnamed, null or blank returns "". A comparison against
    ''' "DA" therefore only catches the first case.
    ''' </summary>
    Public Property CELL_FORMAT_STRING() As String
        Get
            If mvarCELL_FORMAT_STRING Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_FORMAT_STRING.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_FORMAT_STRING.Attributes(0).Name <> "value" Then
                ' Only the name of Attributes(0) is checked. If another attribute precedes
                ' "value", this branch returns "" even though SetAttribute may have stored a
                ' value.
                Return ""
            ElseIf mvarCELL_FORMAT_STRING.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_FORMAT_STRING.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                ' Returns the raw attribute text, untrimmed.
                Return mvarCELL_FORMAT_STRING.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            ' SetAttribute replaces an existing "value" attribute or appends a new one. A newly
            ' appended attribute lands after any attributes already on the element.
            mvarCELL_FORMAT_STRING.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Follows the CELL_FORMAT_STRING pattern: "DA" for a missing element or no attributes, "" for
    ''' a misnamed, null or blank first attribute, otherwise the raw text. The setter writes and
    ''' then saves.
    ''' </summary>
    Public Property CELL_FORMATTED_VALUE() As String
        Get
            If mvarCELL_FORMATTED_VALUE Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_FORMATTED_VALUE.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_FORMATTED_VALUE.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarCELL_FORMATTED_VALUE.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_FORMATTED_VALUE.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarCELL_FORMATTED_VALUE.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            mvarCELL_FORMATTED_VALUE.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same "DA"/"" default split and save-on-set behaviour as CELL_FORMAT_STRING, on
    ''' mvarCELL_VALUE.
    ''' </summary>
    Public Property CELL_VALUE() As String
        Get
            If mvarCELL_VALUE Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_VALUE.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_VALUE.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarCELL_VALUE.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_VALUE.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarCELL_VALUE.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            mvarCELL_VALUE.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Returned as text, not as a number, with "DA" or "" when the attribute is absent or blank.
    ''' </summary>
    Public Property CELL_CELL_ORDINAL() As String
        Get
            If mvarCELL_CELL_ORDINAL Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_CELL_ORDINAL.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_CELL_ORDINAL.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarCELL_CELL_ORDINAL.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_CELL_ORDINAL.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarCELL_CELL_ORDINAL.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            mvarCELL_CELL_ORDINAL.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as CELL_FORMAT_STRING, on mvarCELL_NON_EMPTY_BEHAVIOR.
    ''' </summary>
    Public Property CELL_NON_EMPTY_BEHAVIOR() As String
        Get
            If mvarCELL_NON_EMPTY_BEHAVIOR Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_NON_EMPTY_BEHAVIOR.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_NON_EMPTY_BEHAVIOR.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarCELL_NON_EMPTY_BEHAVIOR.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_NON_EMPTY_BEHAVIOR.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarCELL_NON_EMPTY_BEHAVIOR.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            mvarCELL_NON_EMPTY_BEHAVIOR.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Kept as a string like the others, so an ordering value such as "10" comes back as text, and
    ''' "DA" or "" signal absence.
    ''' </summary>
    Public Property CELL_SOLVE_ORDER() As String
        Get
            If mvarCELL_SOLVE_ORDER Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_SOLVE_ORDER.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_SOLVE_ORDER.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarCELL_SOLVE_ORDER.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_SOLVE_ORDER.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarCELL_SOLVE_ORDER.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            mvarCELL_SOLVE_ORDER.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' The backing field is mvarCELL_CELL_EVALUATION_LIST, whose name differs from the property's
    ''' name; both the getter and the setter use that field.
    ''' </summary>
    Public Property CELL_EVALUATION_LIST() As String
        Get
            If mvarCELL_CELL_EVALUATION_LIST Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_CELL_EVALUATION_LIST.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_CELL_EVALUATION_LIST.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarCELL_CELL_EVALUATION_LIST.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_CELL_EVALUATION_LIST.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarCELL_CELL_EVALUATION_LIST.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            mvarCELL_CELL_EVALUATION_LIST.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as CELL_FORMAT_STRING, on mvarCELL_BACK_COLOR. The text is passed through
    ''' without any colour parsing.
    ''' </summary>
    Public Property CELL_BACK_COLOR() As String
        Get
            If mvarCELL_BACK_COLOR Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_BACK_COLOR.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_BACK_COLOR.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarCELL_BACK_COLOR.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_BACK_COLOR.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarCELL_BACK_COLOR.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            mvarCELL_BACK_COLOR.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as CELL_BACK_COLOR, on mvarCELL_FORE_COLOR.
    ''' </summary>
    Public Property CELL_FORE_COLOR() As String
        Get
            If mvarCELL_FORE_COLOR Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_FORE_COLOR.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_FORE_COLOR.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarCELL_FORE_COLOR.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_FORE_COLOR.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarCELL_FORE_COLOR.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            mvarCELL_FORE_COLOR.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as CELL_FORMAT_STRING, on mvarCELL_FONT_FLAG.
    ''' </summary>
    Public Property CELL_FONT_FLAG() As String
        Get
            If mvarCELL_FONT_FLAG Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_FONT_FLAG.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_FONT_FLAG.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarCELL_FONT_FLAG.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_FONT_FLAG.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarCELL_FONT_FLAG.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            mvarCELL_FONT_FLAG.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as CELL_FORMAT_STRING, on mvarCELL_FONT_SIZE; the size stays text.
    ''' </summary>
    Public Property CELL_FONT_SIZE() As String
        Get
            If mvarCELL_FONT_SIZE Is Nothing Then
                Return "DA"
            ElseIf mvarCELL_FONT_SIZE.Attributes.Count <= 0 Then
                Return "DA"
            ElseIf mvarCELL_FONT_SIZE.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarCELL_FONT_SIZE.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarCELL_FONT_SIZE.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarCELL_FONT_SIZE.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            mvarCELL_FONT_SIZE.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Returns the mvarUseRowGenerate field directly, with no XML lookup and no setter here, so it
    ''' reflects whatever that field was last assigned.
    ''' </summary>
    Public ReadOnly Property UseRowGenerateFunction() As Boolean
        Get
            Return mvarUseRowGenerate
        End Get
    End Property

    ''' <summary>
    ''' Column counterpart of UseRowGenerateFunction, returning mvarUseColumnGenerate directly.
    ''' </summary>
    Public ReadOnly Property UseColumnGenerateFunction() As Boolean
        Get
            Return mvarUseColumnGenerate
        End Get
    End Property

#End Region

#Region "Query Modification"

    ''' <summary>
    ''' Writes SelectedCubeView into the query XML in memory: three attributes on the Cube element,
    ''' then a CachedCubeView child that is rebuilt for cached views and removed otherwise. It does
    ''' not call QueryDocument.Save. The changes reach mvarItemFile only when a later save happens,
    ''' for example through any property setter above.
    ''' </summary>
    Public Sub AddCubeView()
        Const NODE_CUBEVIEW_MODE As String = "Cube"
        Dim cubeNode As XmlNode
        Dim cubeViewAttribute As XmlAttribute
        ' GetElementsByTagName searches all descendants of mvarItemRoot, and index 0 takes the
        ' first match. A document without any Cube element gives Nothing here and the next line
        ' fails, so one must exist.
        cubeNode = mvarItemRoot.GetElementsByTagName(NODE_CUBEVIEW_MODE)(0)
        cubeViewAttribute = cubeNode.Attributes("viewkey")

        ' Each of the three attributes is created only when absent, so repeated calls overwrite
        ' values in place rather than duplicating attributes.
        If cubeViewAttribute Is Nothing Then
            cubeViewAttribute = QueryDocument.CreateAttribute("viewkey")
            cubeNode.Attributes.Append(cubeViewAttribute)
        End If
        'Set the CubeView Key 
        cubeViewAttribute.Value = SelectedCubeView.Key

        '****************************************
        'Now, save all SelectedCubeView data
        '****************************************
        cubeViewAttribute = cubeNode.Attributes("viewguid")
        If cubeViewAttribute Is Nothing Then
            cubeViewAttribute = QueryDocument.CreateAttribute("viewguid")
            cubeNode.Attributes.Append(cubeViewAttribute)
        End If
        ' The GUID is stored in its default string form. The same value is written again as the
        ' guid attribute of CachedCubeView below.
        cubeViewAttribute.Value = SelectedCubeView.GUID.ToString

        'UseDimensionMeasureCompatabilityFunction
        cubeViewAttribute = cubeNode.Attributes("usedimensionmeasurecompatibility")
        If cubeViewAttribute Is Nothing Then
            cubeViewAttribute = QueryDocument.CreateAttribute("usedimensionmeasurecompatibility")
            cubeNode.Attributes.Append(cubeViewAttribute)
        End If
        ' Stored as lowercase "true"/"false" through XmlConvert, the same form the Boolean setters
        ' above use.
        cubeViewAttribute.Value = System.Xml.XmlConvert.ToString(UseDimensionMeasureCompatibility)

        '********************************************************
        'Now Save the Dimensions and Measures of the CubeView
        '********************************************************
        Dim cachedCubeViewNode As XmlNode
        Dim cubeViewDimension As XmlNode
        Dim cubeViewMeasure As XmlNode
        ' Item looks only at direct children of mvarItemRoot, unlike the descendant search used
        ' for Cube, and returns Nothing when there is no such child.
        cachedCubeViewNode = mvarItemRoot.Item("CachedCubeView")

        ' Only the Cached type keeps a CachedCubeView node. Every other type falls to the Else
        ' branch, which removes any node left from an earlier cached selection.
        If SelectedCubeView.Type = CubeView.CubeViewTypeEnum.Cached Then '2 Cached
            If cachedCubeViewNode Is Nothing Then 'If the parent node has not been created for cubeview...create
                cachedCubeViewNode = QueryDocument.CreateElement("CachedCubeView")
                mvarItemRoot.AppendChild(cachedCubeViewNode)
            Else   'Delete the Children of the parent CachedNode
                ' RemoveAll clears child elements and attributes alike, which is why guid and name
                ' are re-created below instead of updated. Without it, a second call would append
                ' a second Dimensions and Measures list.
                cachedCubeViewNode.RemoveAll()
            End If

            'Set the attibutes for the CachedCubeView node
            cubeViewAttribute = QueryDocument.CreateAttribute("guid")
            cubeViewAttribute.Value = SelectedCubeView.GUID.ToString
            cachedCubeViewNode.Attributes.Append(cubeViewAttribute)
            cubeViewAttribute = QueryDocument.CreateAttribute("name")
            cubeViewAttribute.Value = SelectedCubeView.Name
            cachedCubeViewNode.Attributes.Append(cubeViewAttribute)

            '******DIMMENSIONS*********
            'Dimension Node wih children Dimension nodes will be appended..
            'All Dimensions will be deleted and added again
            cubeViewDimension = QueryDocument.CreateElement("Dimensions")
            cachedCubeViewNode.AppendChild(cubeViewDimension) 'append Dimensions to cachedCubeViewNode
            Dim tempDimension As String
            For Each tempDimension In SelectedCubeView.Dimenions
                cubeViewMeasure = QueryDocument.CreateElement("Dimension")
                cubeViewAttribute = QueryDocument.CreateAttribute("name")
                cubeViewAttribute.Value = tempDimension
                cubeViewMeasure.Attributes.Append(cubeViewAttribute)
                cubeViewDimension.AppendChild(cubeViewMeasure)
            Next

            '******MEASURES*********
            'Measures Node wih children Measure nodes will be appended..
            'All Measures will be deleted and added again
            cubeViewDimension = QueryDocument.CreateElement("Measures")
            cachedCubeViewNode.AppendChild(cubeViewDimension) 'append Measures to cachedCubeViewNode
            Dim tempMeasure As String
            For Each tempMeasure In SelectedCubeView.Measures
                cubeViewMeasure = QueryDocument.CreateElement("Measure")
                ' Measure entries use an attribute spelled "Uniquename", not "name" as the
                ' dimension entries do. Anything reading this XML must match that spelling.
                cubeViewAttribute = QueryDocument.CreateAttribute("Uniquename")
                cubeViewAttribute.Value = tempMeasure
                cubeViewMeasure.Attributes.Append(cubeViewAttribute)
                cubeViewDimension.AppendChild(cubeViewMeasure)
            Next

        Else
            ' When the view is not cached and no node exists, nothing changes.
            If Not cachedCubeViewNode Is Nothing Then
                mvarItemRoot.RemoveChild(cachedCubeViewNode)
            End If
        End If

    End Sub


#End Region

End Class
