' Keeps a query's per-measure display styles, panel layout settings and extended key/value
' configuration in step between in-memory objects and the query's XML document, saving the
' document to mvarItemFile after most changes. Each measure style is a QueryAxisMember element
' under the QueryMeasuresStyles element, holding the unique name, caption, data style and display
' type as CDATA. AddMeasureStyles rebuilds that element from a measure list, SetMeasureDisplayType
' updates one entry plus the cached QueryMeasureStyles list, and PrepareMeasureStyles copies
' cached styles back onto measures. Panel settings sit in a "value" attribute, and the extended
' configuration is a Base64 string loaded lazily and rewritten whole.
Imports System.Drawing
Imports GarroTix.MiniGraph
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Utility
Imports GarroTix.Common.Licensing
Imports GarroTix.Comomon.Definitions
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames

Partial Public Class QueryBase
    Inherits BaseObject
    Implements IQueryStatistics
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryGraphStyle


#Region "Private Global Variables"

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Rebuilds the measure-style XML from scratch: existing entries and the cached
    ''' QueryMeasureStyles list are emptied first, then one QueryAxisMember is appended per
    ''' qualifying measure. The cache is not refilled here. Exceptions inside the loop are
    ''' swallowed, so a partial rebuild can still be saved.
    ''' </summary>
    Public Sub AddMeasureStyles(ByRef MyMembers As QueryContext.QueryMeasures) Implements IQueryTableStyle.AddMeasureStyles
        Try
            If mvarQueryDocument Is Nothing Then
                Return
            End If
            If mvarItemQueryMeasuresStyle Is Nothing Then
                Return
            End If
            ' Guards against the field pointing at some other element, whose children the
            ' RemoveAll below would otherwise wipe.
            If mvarItemQueryMeasuresStyle.Name.Equals("QueryMeasuresStyles") = False Then
                Return
            End If
            If (Not mvarQueryMeasureStyles Is Nothing) AndAlso (mvarQueryMeasureStyles.Count > 0) Then
                mvarQueryMeasureStyles.Clear()
            End If

            If (Not mvarItemQueryMeasuresStyle.ChildNodes Is Nothing) AndAlso (mvarItemQueryMeasuresStyle.ChildNodes.Count > 0) Then
                mvarItemQueryMeasuresStyle.RemoveAll()
            End If

            ' Exit Try, unlike the Return guards above, still reaches the Save below, so a null or
            ' empty list persists the now-empty style element.
            If MyMembers Is Nothing Then
                Exit Try
            End If
            If MyMembers.Count <= 0 Then
                Exit Try
            End If
            Dim mm As QueryContext.QueryMeasure
            Dim mi, mc As Xml.XmlElement
            Dim md As Xml.XmlCDataSection
            For Each mm In MyMembers
                ' A measure with a real display type but no style gets a single-space style so it
                ' is written, not skipped. For example, a non-Unknown key with Style "" becomes "
                ' " and is written. An Unknown key with Style "" is skipped. A null Display with
                ' Style "" is still written, with an empty DataStyle and DisplayType.
                If Not ((mm.Display Is Nothing) OrElse (mm.Display.Key = MiniGraphType.Unknown.ToString) OrElse (mm.Style <> "")) Then
                    mm.Style = " "
                End If
                If (mm.Style = "") AndAlso (Not mm.Display Is Nothing AndAlso mm.Display.Key = MiniGraphType.Unknown.ToString) Then
                Else
                    mi = mvarQueryDocument.CreateElement("QueryAxisMember")
                    mc = mvarQueryDocument.CreateElement("MemberUniqueName")
                    md = mvarQueryDocument.CreateCDataSection(mm.MeasureName)
                    mc.AppendChild(md)
                    mi.AppendChild(mc)
                    mc = mvarQueryDocument.CreateElement("MemberCaption")
                    md = mvarQueryDocument.CreateCDataSection(mm.MeasureCaption)
                    mc.AppendChild(md)
                    mi.AppendChild(mc)
                    mc = mvarQueryDocument.CreateElement("DataStyle")
                    md = mvarQueryDocument.CreateCDataSection(mm.Style)
                    mc.AppendChild(md)
                    mi.AppendChild(mc)
                    mc = mvarQueryDocument.CreateElement("DisplayType")
                    ' An absent display is stored as an empty CDATA section so every entry keeps
                    ' all four child elements.
                    If mm.Display Is Nothing Then
                        md = mvarQueryDocument.CreateCDataSection(String.Empty)
                    Else
                        md = mvarQueryDocument.CreateCDataSection(mm.Display.SaveToString)
                    End If
                    mc.AppendChild(md)
                    mi.AppendChild(mc)
                    mvarItemQueryMeasuresStyle.AppendChild(mi)
                End If

            Next
        Catch ex As Exception
        End Try

        QueryDocument.Save(mvarItemFile)

    End Sub

    ''' <summary>
    ''' Clears the stored and cached measure styles. Pass mySave False to batch this with other
    ''' edits before a single save.
    ''' </summary>
    Public Sub RemoveMeasureStyle(Optional ByVal mySave As Boolean = True) Implements IQueryTableStyle.RemoveMeasureStyle
        If mvarItemQueryMeasuresStyle Is Nothing Then
            Return
        End If
        If (Not mvarItemQueryMeasuresStyle.ChildNodes Is Nothing) AndAlso (mvarItemQueryMeasuresStyle.ChildNodes.Count > 0) Then
            mvarItemQueryMeasuresStyle.RemoveAll()
        End If
        If (Not mvarQueryMeasureStyles Is Nothing) AndAlso (mvarQueryMeasureStyles.Count > 0) Then
            mvarQueryMeasureStyles.Clear()
        End If
        If mySave Then QueryDocument.Save(mvarItemFile)
    End Sub


    ''' <summary>
    ''' Copies Style and Display from the cached style list onto each measure, matched by
    ''' MeasureName. Measures without a cached entry keep their current values, and any exception is
    ''' swallowed.
    ''' </summary>
    Public Sub PrepareMeasureStyles(ByRef MyMembers As QueryContext.QueryMeasures) Implements IQueryTableStyle.PrepareMeasureStyles
        Try
            If MyMembers Is Nothing Then
                Exit Try
            End If
            If MyMembers.Count <= 0 Then
                Exit Try
            End If
            ' Nothing is copied unless IsMeasureStyleDefined reports that styles exist.
            If Not IsMeasureStyleDefined Then Exit Try
            Dim mm As QueryContext.QueryMeasure
            For Each mm In MyMembers
                If Not Me.QueryMeasureStyles(mm.MeasureName) Is Nothing Then
                    mm.Style = Me.QueryMeasureStyles(mm.MeasureName).Style
                    mm.Display = Me.QueryMeasureStyles(mm.MeasureName).Display
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the raw child markup of the measure-style element, or an empty string when that
    ''' element is absent.
    ''' </summary>
    Public Overridable Function GetMeasuresStyleInnerXML() As String
        Dim mm As String = ""

        If mvarItemQueryMeasuresStyle Is Nothing Then
            Return mm
        End If

        mm = mvarItemQueryMeasuresStyle.InnerXml

        Return mm
    End Function

    ''' <summary>
    ''' Replaces the measure-style element's content with caller-supplied markup and saves. It
    ''' returns False only for a null argument or a missing element. Malformed markup throws from
    ''' the InnerXml setter before the save.
    ''' </summary>
    Public Overridable Function SetMeasuresStyleInnerXML(ByVal MyInnerXML As String) As Boolean
        If MyInnerXML Is Nothing Then
            Return False
        End If

        If mvarItemQueryMeasuresStyle Is Nothing Then
            Return False
        End If

        If Not mvarItemQueryMeasuresStyle.ChildNodes Is Nothing Then
            If mvarItemQueryMeasuresStyle.ChildNodes.Count > 0 Then
                ' XmlElement.RemoveAll also drops the element's attributes, not just its children.
                mvarItemQueryMeasuresStyle.RemoveAll()
            End If
        End If

        mvarItemQueryMeasuresStyle.InnerXml = MyInnerXML
        QueryDocument.Save(mvarItemFile)

        Return True

    End Function

    ''' <summary>
    ''' Same as GetMeasuresStyleInnerXML, but for the query-members style element.
    ''' </summary>
    Public Overridable Function GetQueryMembersStyleInnerXML() As String
        Dim mm As String = ""

        If mvarItemQueryMembersStyle Is Nothing Then
            Return mm
        End If

        mm = mvarItemQueryMembersStyle.InnerXml

        Return mm
    End Function

    ''' <summary>
    ''' Same contract as SetMeasuresStyleInnerXML, applied to the query-members style element.
    ''' </summary>
    Public Overridable Function SetQueryMembersStyleInnerXML(ByVal MyInnerXML As String) As Boolean
        If MyInnerXML Is Nothing Then
            Return False
        End If

        If mvarItemQueryMembersStyle Is Nothing Then
            Return False
        End If

        If Not mvarItemQueryMembersStyle.ChildNodes Is Nothing Then
            If mvarItemQueryMembersStyle.ChildNodes.Count > 0 Then
                mvarItemQueryMembersStyle.RemoveAll()
            End If
        End If

        mvarItemQueryMembersStyle.InnerXml = MyInnerXML
        QueryDocument.Save(mvarItemFile)

        Return True

    End Function

    ''' <summary>
    ''' Only the first attribute is read, and it must be named "value". A missing element, an empty
    ''' value or an unrecognised value all yield Vertical.
    ''' </summary>
    Public Property PanelDirection() As QueryDocumentDirection
        Get
            If mvarItemPanelDirection Is Nothing Then
                Return QueryDocumentDirection.Vertical
            End If

            If mvarItemPanelDirection.Attributes.Count <= 0 Then
                Return QueryDocumentDirection.Vertical
            End If

            If mvarItemPanelDirection.Attributes(0).Name <> "value" Then
                Return QueryDocumentDirection.Vertical
            End If

            If mvarItemPanelDirection.Attributes(0).Value Is Nothing Then
                Return QueryDocumentDirection.Vertical
            End If

            If mvarItemPanelDirection.Attributes(0).Value.Trim = "" Then
                Return QueryDocumentDirection.Vertical
            End If

            Dim mm = mvarItemPanelDirection.Attributes(0).Value
            ' Matching against the enum member names is exact and case-sensitive, so "horizontal"
            ' falls through to Vertical.
            If mm = NameOf(QueryDocumentDirection.Vertical) Then
                Return QueryDocumentDirection.Vertical
            ElseIf mm = NameOf(QueryDocumentDirection.Horizontal) Then
                Return QueryDocumentDirection.Horizontal
            End If

            Return QueryDocumentDirection.Vertical
        End Get

        Set(ByVal MyValue As QueryDocumentDirection)
            Try
                ' Any failure, such as a missing panel element, is swallowed silently and nothing
                ' is saved.
                mvarItemPanelDirection.SetAttribute("value", DeclaredName(MyValue))
                QueryDocument.Save(mvarItemFile)
            Catch ex As Exception
            End Try
        End Set

    End Property

    ''' <summary>
    ''' Read like PanelDirection: the first attribute must be "value", and every missing, blank or
    ''' unparsable case returns 0.
    ''' </summary>
    Public Property PanelLag() As Integer
        Get


            If mvarItemPanelLag Is Nothing Then
                Return 0
            End If

            If mvarItemPanelLag.Attributes.Count <= 0 Then
                Return 0
            End If

            If mvarItemPanelLag.Attributes(0).Name <> "value" Then
                Return 0
            End If

            If mvarItemPanelLag.Attributes(0).Value Is Nothing Then
                Return 0
            End If

            If mvarItemPanelLag.Attributes(0).Value.Trim = "" Then
                Return 0
            End If

            Try
                ' XmlConvert uses invariant XML number rules. For example, "5" gives 5, while
                ' "abc" or an out-of-range value throws and is mapped to 0.
                Return Xml.XmlConvert.ToInt32(mvarItemPanelLag.Attributes(0).Value)
            Catch pe As Exception
                Return 0
            End Try

        End Get

        Set(ByVal MyValue As Integer)
            Try
                mvarItemPanelLag.SetAttribute("value", Xml.XmlConvert.ToString(MyValue))
                QueryDocument.Save(mvarItemFile)
            Catch ex As Exception
                ' Unlike the PanelDirection setter, failures here are passed to Ostalo.E rather
                ' than ignored.
                GarroTix.Utility.Ostalo.E(ex)
            End Try
        End Set

    End Property

    ''' <summary>
    ''' Upserts one measure's display type both in the XML and in the cached QueryMeasureStyles
    ''' list, creating the style root and the member entry when they do not exist.
    ''' </summary>
    Public Sub SetMeasureDisplayType(ByRef m As QueryContext.QueryMeasure) Implements IQueryTableStyle.SetMeasureDisplayType
        Try
            If mvarItemQueryMeasuresStyle Is Nothing Then
                Me.CreateMeasureSyleRoot()
            End If

            ' XPathStringLiteral quotes the name so measure names containing quotes do not break
            ' the XPath expression.
            Dim mc As XmlNode = mvarItemQueryMeasuresStyle.SelectSingleNode(String.Format("QueryAxisMember/MemberUniqueName[text()={0}]", XPathStringLiteral(m.MeasureName)))

            If mc Is Nothing Then
                ' A new entry is built with the measure's current Display, so no separate
                ' DisplayType update is needed on this path.
                mc = CreateMeasureSyleElement(m)
            Else
                With mc
                    ' The default indexer returns the first child element named DisplayType.
                    ' Inside the With block, the leading dot still refers to the original
                    ' MemberUniqueName node, not to the reassigned mc.
                    mc = mc.ParentNode("DisplayType")
                    If mc Is Nothing Then
                        mc = .ParentNode.AppendChild(QueryDocument.CreateElement("DisplayType"))
                    End If
                End With
                If m.Display Is Nothing Then
                    mc.InnerXml = String.Format("<![CDATA[]]>")
                Else
                    mc.InnerXml = String.Format("<![CDATA[{0}]]>", m.Display.SaveToString)
                End If
            End If

            ' When no cached style exists, one is created from the measure's caption and name.
            ' Either way its Display is set to the measure's Display.
            Dim mx As QueryMeasureStyle = Me.QueryMeasureStyles(m.MeasureName)
            If mx Is Nothing Then
                Dim my As New QueryMeasureStyle
                my.Display = m.Display
                my.Caption = m.MeasureCaption
                my.UniqueName = m.MeasureName
                Me.QueryMeasureStyles.Add(my)
                mx = my
            End If
            mx.Display = m.Display

        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Needs mvarQueryDocument and mvarItemRoot to be set. The new element is attached directly
    ''' under the root.
    ''' </summary>
    Private Sub CreateMeasureSyleRoot()
        mvarItemQueryMeasuresStyle = mvarQueryDocument.CreateElement("QueryMeasuresStyles")
        mvarItemRoot.AppendChild(mvarItemQueryMeasuresStyle)
    End Sub

    ''' <summary>
    ''' Builds the same four-child QueryAxisMember layout as AddMeasureStyles and appends it to the
    ''' measure-style element. Callers must ensure that element exists, as SetMeasureDisplayType
    ''' does.
    ''' </summary>
    Public Function CreateMeasureSyleElement(ByRef m As QueryContext.QueryMeasure) As Xml.XmlElement
        Dim mi As XmlElement = mvarQueryDocument.CreateElement("QueryAxisMember")
        With mi
            Dim mc As XmlElement = mvarQueryDocument.CreateElement("MemberUniqueName")
            Dim md As XmlCDataSection = mvarQueryDocument.CreateCDataSection(m.MeasureName)
            mc.AppendChild(md)
            .AppendChild(mc)
            mc = mvarQueryDocument.CreateElement("MemberCaption")
            md = mvarQueryDocument.CreateCDataSection(m.MeasureCaption)
            mc.AppendChild(md)
            .AppendChild(mc)
            mc = mvarQueryDocument.CreateElement("DataStyle")
            md = mvarQueryDocument.CreateCDataSection(m.Style)
            mc.AppendChild(md)
            .AppendChild(mc)
            mc = mvarQueryDocument.CreateElement("DisplayType")
            If m.Display Is Nothing Then
                md = mvarQueryDocument.CreateCDataSection(Nothing)
            Else
                md = mvarQueryDocument.CreateCDataSection(m.Display.SaveToString)
            End If
            mc.AppendChild(md)
            .AppendChild(mc)
            mvarItemQueryMeasuresStyle.AppendChild(mi)
        End With

        Return mi

    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Reads the configuration from the document the first time GetValue, SetValue or RemoveValue
    ''' needs it; a missing or empty element gives an empty configuration.
    ''' </summary>
    Private Sub LoadExtendedConfiguration()
        ' The configuration loads only once. If loading throws before the fallback below, the
        ' field stays Nothing and the next call tries again.
        If varExtendedConfiguration IsNot Nothing Then Return
        Try
            Dim mylst As System.Xml.XmlNodeList
            ' Only the first matching element's text is used.
            mylst = mvarItemRoot.GetElementsByTagName("ExtendedConfiguration")
            If mylst.Count > 0 Then
                Dim mystr As String = mylst(0).InnerText
                If mystr IsNot Nothing Then
                    If mystr <> String.Empty Then
                        varExtendedConfiguration = Orion.Poly.ObjectFromBase64(Of Orion.Configuration.GenericConfiguration)(mystr)
                    End If
                End If
            End If
            If varExtendedConfiguration Is Nothing Then
                varExtendedConfiguration = New GarroTix.Orion.Configuration.GenericConfiguration
            End If
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to the lazily loaded configuration. Missing-key behaviour is whatever
    ''' GenericConfiguration.GetValue does.
    ''' </summary>
    Public Function GetValue(Of T)(ByVal key As String) As T Implements IQueryTableStyle.GetValue
        LoadExtendedConfiguration()
        Return varExtendedConfiguration.GetValue(Of T)(key)
    End Function

    Public Sub SetValue(ByVal key As String, ByVal value As Object) Implements IQueryTableStyle.SetValue
        Dim mystr As String = Nothing
        LoadExtendedConfiguration()
        ' The whole configuration is reserialised on every call, not just the changed key, and the
        ' document is saved each time.
        varExtendedConfiguration.SetValue(key, value)
        ' With a bare name, SelectSingleNode only matches a direct child of the root.
        ' GetElementsByTagName in LoadExtendedConfiguration searches all descendants.
        Dim mynd As System.Xml.XmlNode = mvarItemRoot.SelectSingleNode("ExtendedConfiguration")
        If mynd Is Nothing Then
            mynd = mvarQueryDocument.CreateElement("ExtendedConfiguration")
            mvarItemRoot.AppendChild(mynd)
        End If

        mystr = Orion.Poly.ObjectToBase64(varExtendedConfiguration)
        mynd.InnerXml = String.Format("<![CDATA[{0}]]>", mystr)

        QueryDocument.Save(mvarItemFile)
    End Sub

    Public Sub RemoveValue(ByVal key As String) Implements IQueryTableStyle.RemoveValue

        Dim mystr As String = Nothing
        LoadExtendedConfiguration()
        ' After removal, the remaining configuration is written back the same way SetValue does,
        ' creating the element if needed.
        varExtendedConfiguration.Values.Remove(key)

        Dim mynd As System.Xml.XmlNode = mvarItemRoot.SelectSingleNode("ExtendedConfiguration")
        If mynd Is Nothing Then
            mynd = mvarQueryDocument.CreateElement("ExtendedConfiguration")
            mvarItemRoot.AppendChild(mynd)
        End If

        ' Wrapping the Base64 text in CDATA keeps it as a single text node that
        ' LoadExtendedConfiguration reads back through InnerText.
        mystr = Orion.Poly.ObjectToBase64(varExtendedConfiguration)
        mynd.InnerXml = String.Format("<![CDATA[{0}]]>", mystr)

        QueryDocument.Save(mvarItemFile)

    End Sub

#End Region

End Class
