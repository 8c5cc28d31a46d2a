' Stores a report panel's settings as XML elements that the panel holds, and keeps panels and
' reports in collections keyed by ItemName. AddMeasureStyles rebuilds the QueryMeasuresStyles
' element from a list of measures. PrepareMeasureStyles copies styles from the QueryMeasureStyles
' collection back onto measures. PanelDirection and PanelLag read and write a "value" attribute.
' GetValue, SetValue and RemoveValue work on a base64 ExtendedConfiguration block, which is
' decoded once and then cached. Most setters call QueryStaticReport.SaveDocument right after they
' change the XML.
Option Explicit On
Option Strict On

Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports GarroTix.Orion.Configuration
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Connectors
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames

Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle, IQueryDisplayMode, IQueryStaticReportPanelStyle, IQueryGraphStyle


#Region " Member Variables"

    ' Document
    ' =========================

    Private mvarItemRoot As Xml.XmlElement
    ''' <summary>
    ''' Element whose first attribute, "value", holds the direction name read and written by
    ''' PanelDirection.
    ''' </summary>
    Private mvarItemPanelDirection As Xml.XmlElement
    ''' <summary>
    ''' Element whose first attribute, "value", holds the integer read and written by PanelLag.
    ''' </summary>
    Private mvarItemPanelLag As Xml.XmlElement
    ''' <summary>
    ''' Cache filled lazily by initExtendedConfiguration; once set it is not reread from the XML.
    ''' </summary>
    Private varExtendedConfiguration As GenericConfiguration
    ''' <summary>
    ''' The QueryMeasuresStyles element whose children AddMeasureStyles, RemoveMeasureStyle and
    ''' SetMeasuresStyleInnerXML replace.
    ''' </summary>
    Protected mvarItemQueryMeasuresStyle As Xml.XmlElement
    ''' <summary>
    ''' In-memory style collection; it is cleared whenever the XML styles are rebuilt or removed.
    ''' </summary>
    Protected mvarQueryMeasureStyles As QueryMeasureStyles


#End Region

#Region " Add/Remove Query Measure Styles"

    Public Sub AddMeasureStyles(ByRef MyMembers As QueryMeasures) Implements IQueryTableStyle.AddMeasureStyles

        Try

            ' These three guards leave through Exit Sub, so they skip the SaveDocument call at the
            ' end, unlike the GoTo TheEnd exits below.
            If QueryStaticReport.QueryDocument Is Nothing Then Exit Sub
            If mvarItemQueryMeasuresStyle Is Nothing Then Exit Sub
            If mvarItemQueryMeasuresStyle.Name <> "QueryMeasuresStyles" Then Exit Sub

            ' Both the cached collection and the XML children are emptied first, so the element is
            ' rebuilt from scratch rather than appended to.
            If (Not mvarQueryMeasureStyles Is Nothing) AndAlso (mvarQueryMeasureStyles.Count > 0) Then
                mvarQueryMeasureStyles.Clear()
            End If
            If (Not mvarItemQueryMeasuresStyle.ChildNodes Is Nothing) AndAlso (mvarItemQueryMeasuresStyle.ChildNodes.Count > 0) Then
                mvarItemQueryMeasuresStyle.RemoveAll()
            End If

            ' With a null or empty list the element stays empty and the document is still saved,
            ' which removes every stored style.
            If MyMembers Is Nothing Then GoTo TheEnd
            If MyMembers.Count <= 0 Then GoTo TheEnd

            Dim oMeasure As QueryMeasure
            Dim itemQueryAxisMember As Xml.XmlElement
            Dim itemMemberUniqueName As Xml.XmlElement
            Dim itemMemberCaption As Xml.XmlElement
            Dim itemStyle As Xml.XmlElement
            Dim itemDisplayType As Xml.XmlElement
            Dim DocCD As Xml.XmlCDataSection

            For Each oMeasure In MyMembers
                ' Example: measure A has Style "x" and no Display, measure B has Style "" and a
                ' Display. A yields MemberUniqueName, MemberCaption and DataStyle; B yields
                ' MemberUniqueName, MemberCaption and DisplayType. A measure with neither gets no
                ' entry.
                If oMeasure.Style <> "" Then
                    itemQueryAxisMember = QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
                    ' unique name
                    itemMemberUniqueName = QueryStaticReport.QueryDocument.CreateElement("MemberUniqueName")
                    ' Values go into CDATA sections, so markup characters in names or captions
                    ' stay as text.
                    DocCD = QueryStaticReport.QueryDocument.CreateCDataSection(oMeasure.MeasureName)
                    itemMemberUniqueName.AppendChild(DocCD)
                    itemQueryAxisMember.AppendChild(itemMemberUniqueName)
                    ' caption
                    itemMemberCaption = QueryStaticReport.QueryDocument.CreateElement("MemberCaption")
                    DocCD = QueryStaticReport.QueryDocument.CreateCDataSection(oMeasure.MeasureCaption)
                    itemMemberCaption.AppendChild(DocCD)
                    itemQueryAxisMember.AppendChild(itemMemberCaption)
                    ' style
                    itemStyle = QueryStaticReport.QueryDocument.CreateElement("DataStyle")
                    DocCD = QueryStaticReport.QueryDocument.CreateCDataSection(oMeasure.Style)
                    itemStyle.AppendChild(DocCD)
                    itemQueryAxisMember.AppendChild(itemStyle)
                    ' display type
                    Try
                        If Not oMeasure.Display Is Nothing Then
                            itemDisplayType = QueryStaticReport.QueryDocument.CreateElement("DisplayType")
                            DocCD = QueryStaticReport.QueryDocument.CreateCDataSection(oMeasure.Display.SaveToString)
                            itemDisplayType.AppendChild(DocCD)
                            itemQueryAxisMember.AppendChild(itemDisplayType)
                        End If
                    Catch ex As Exception
                    End Try
                    ' append the item
                    mvarItemQueryMeasuresStyle.AppendChild(itemQueryAxisMember)
                Else
                    ' In this branch the append is inside the Try, so a failure drops the
                    ' measure's entry entirely.
                    Try
                        If Not oMeasure.Display Is Nothing Then
                            itemQueryAxisMember = QueryStaticReport.QueryDocument.CreateElement("QueryAxisMember")
                            ' unique name
                            itemMemberUniqueName = QueryStaticReport.QueryDocument.CreateElement("MemberUniqueName")
                            DocCD = QueryStaticReport.QueryDocument.CreateCDataSection(oMeasure.MeasureName)
                            itemMemberUniqueName.AppendChild(DocCD)
                            itemQueryAxisMember.AppendChild(itemMemberUniqueName)
                            ' caption
                            itemMemberCaption = QueryStaticReport.QueryDocument.CreateElement("MemberCaption")
                            DocCD = QueryStaticReport.QueryDocument.CreateCDataSection(oMeasure.MeasureCaption)
                            itemMemberCaption.AppendChild(DocCD)
                            itemQueryAxisMember.AppendChild(itemMemberCaption)
                            ' display type
                            itemDisplayType = QueryStaticReport.QueryDocument.CreateElement("DisplayType")
                            DocCD = QueryStaticReport.QueryDocument.CreateCDataSection(oMeasure.Display.SaveToString)
                            itemDisplayType.AppendChild(DocCD)
                            itemQueryAxisMember.AppendChild(itemDisplayType)
                            ' append the item
                            mvarItemQueryMeasuresStyle.AppendChild(itemQueryAxisMember)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next

' Reached on null or empty input, after the element has already been cleared.
TheEnd:

        Catch ex As Exception
        End Try
        ' Outside the outer Try, so the document is saved even if building failed midway, keeping
        ' whatever entries were appended by then.
        Call QueryStaticReport.SaveDocument()

    End Sub

    ''' <summary>
    ''' Empties both the XML element and the cached collection; with mySave False the document is
    ''' not saved here.
    ''' </summary>
    Public Sub RemoveMeasureStyle(Optional ByVal mySave As Boolean = True) Implements IQueryTableStyle.RemoveMeasureStyle
        If mvarItemQueryMeasuresStyle Is Nothing Then Exit Sub
        If (Not mvarItemQueryMeasuresStyle.ChildNodes Is Nothing) AndAlso (mvarItemQueryMeasuresStyle.ChildNodes.Count > 0) Then
            mvarItemQueryMeasuresStyle.RemoveAll()
        End If
        If (Not mvarQueryMeasureStyles Is Nothing) AndAlso (mvarQueryMeasureStyles.Count > 0) Then
            mvarQueryMeasureStyles.Clear()
        End If
        If mySave = True Then
            Call QueryStaticReport.SaveDocument()
        End If
    End Sub

    ''' <summary>
    ''' Copies each measure's stored style by MeasureName, and only when IsMeasureStyleDefined is
    ''' True; measures with no stored style keep their current Style.
    ''' </summary>
    Public Sub PrepareMeasureStyles(ByRef MyMembers As QueryMeasures) Implements IQueryTableStyle.PrepareMeasureStyles
        Try
            If MyMembers Is Nothing = False Then
                If MyMembers.Count > 0 Then
                    If IsMeasureStyleDefined = True Then
                        Dim oMeasure As QueryMeasure
                        For Each oMeasure In MyMembers
                            ' Errors are swallowed by the outer Catch, so measures updated before
                            ' a failure keep their new styles.
                            If Not Me.QueryMeasureStyles.Item(oMeasure.MeasureName) Is Nothing Then
                                oMeasure.Style = Me.QueryMeasureStyles.Item(oMeasure.MeasureName).Style
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no styles element.
    ''' </summary>
    Public Overridable Function GetMeasuresStyleInnerXML() As String
        Dim out As String = ""
        If mvarItemQueryMeasuresStyle Is Nothing = False Then
            out = mvarItemQueryMeasuresStyle.InnerXml
        End If
        GetMeasuresStyleInnerXML = out
    End Function

    ''' <summary>
    ''' Returns True after replacing and saving; on null input or a missing element it exits with
    ''' the default False.
    ''' </summary>
    Public Overridable Function SetMeasuresStyleInnerXML(ByVal MyInnerXML As String) As Boolean
        If MyInnerXML Is Nothing Then Exit Function
        If mvarItemQueryMeasuresStyle Is Nothing Then Exit Function
        If Not mvarItemQueryMeasuresStyle.ChildNodes Is Nothing Then
            If mvarItemQueryMeasuresStyle.ChildNodes.Count > 0 Then
                ' XmlElement.RemoveAll also strips the element's attributes, not only its
                ' children; malformed MyInnerXML makes the InnerXml assignment throw, and that is
                ' not caught here.
                mvarItemQueryMeasuresStyle.RemoveAll()
            End If
        End If
        mvarItemQueryMeasuresStyle.InnerXml = MyInnerXML
        Call QueryStaticReport.SaveDocument()
        Return True
    End Function

#End Region

#Region " Set/Get Panel Direction"

    ' set by xml
    ' <ItemPanelDirection value="Horizontal"/>
    ' <ItemPanelDirection value="Vertical"/>
    Property PanelDirection() As QueryDocumentDirection
        Get
            ' Every unreadable case falls back to Vertical.
            If mvarItemPanelDirection Is Nothing = True Then
                Return QueryDocumentDirection.Vertical
            End If
            If mvarItemPanelDirection.Attributes.Count <= 0 Then
                Return QueryDocumentDirection.Vertical
            End If
            ' Only the first attribute is checked, so a "value" attribute placed second is
            ' ignored.
            If mvarItemPanelDirection.Attributes(0).Name <> "value" Then
                Return QueryDocumentDirection.Vertical
            End If
            If mvarItemPanelDirection.Attributes(0).Value Is Nothing = True Then
                Return QueryDocumentDirection.Vertical
            End If
            If mvarItemPanelDirection.Attributes(0).Value.Trim = "" Then
                Return QueryDocumentDirection.Vertical
            End If
            Dim myValue As String
            myValue = mvarItemPanelDirection.Attributes(0).Value
            ' The comparison is exact and case-sensitive; for example "horizontal" or "
            ' Horizontal" falls through to Vertical.
            If myValue = NameOf(QueryDocumentDirection.Vertical) Then Return QueryDocumentDirection.Vertical
            If myValue = NameOf(QueryDocumentDirection.Horizontal) Then Return QueryDocumentDirection.Horizontal
            Return QueryDocumentDirection.Vertical
        End Get
        Set(ByVal Value As QueryDocumentDirection)
            ' Exceptions are swallowed; if the element is Nothing, nothing is written or saved.
            Try
                mvarItemPanelDirection.SetAttribute("value", DeclaredName(Value))
                Call QueryStaticReport.SaveDocument()
            Catch ex As Exception
            End Try
        End Set
    End Property

#End Region

#Region " Set/Get Panel Lag"

    ' set by xml
    ' <ItemPanelLag value="99"/>
    Property PanelLag() As Integer
        Get
            ' Every unreadable case yields 0.
            If mvarItemPanelLag Is Nothing = True Then
                Return 0
            End If
            If mvarItemPanelLag.Attributes.Count <= 0 Then
                Return 0
            End If
            If mvarItemPanelLag.Attributes(0).Name <> "value" Then
                Return 0
            End If
            If mvarItemPanelLag.Attributes(0).Value Is Nothing = True Then
                Return 0
            End If
            If mvarItemPanelLag.Attributes(0).Value.Trim = "" Then
                Return 0
            End If
            Dim intValue As Integer
            Try
                ' XmlConvert parses culture-independently; "99" gives 99, while "9.5", "abc" or
                ' "3000000000" throw and become 0.
                intValue = System.Xml.XmlConvert.ToInt32(mvarItemPanelLag.Attributes(0).Value)
            Catch ex As Exception
                intValue = 0
            End Try
            Return intValue
        End Get
        Set(ByVal Value As Integer)
            Try
                ' XmlConvert.ToString writes the invariant form that the getter's ToInt32 reads
                ' back.
                mvarItemPanelLag.SetAttribute("value", Xml.XmlConvert.ToString(Value))
                Call QueryStaticReport.SaveDocument()
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Overridable Property QueryDocument() As GarroTix.Orion.Core.CubePlayerXmlDocument Implements IQueryTableStyle.QueryDocument
        Get
            ' Derived from the root element's owner document; the CType throws if that document is
            ' not a CubePlayerXmlDocument, and a Nothing root throws too.
            QueryDocument = CType(mvarItemRoot.OwnerDocument, CubePlayerXmlDocument)
        End Get
        Set(ByVal Value As CubePlayerXmlDocument)

        End Set
    End Property

    Public Sub SetMeasureDisplayType(ByRef m As QueryMeasure) Implements IQueryTableStyle.SetMeasureDisplayType
    End Sub

#End Region

#Region " Extended Configuration "

    ''' <summary>
    ''' Decodes the configuration once; a missing or empty ExtendedConfiguration element gives a new
    ''' empty GenericConfiguration, and decoding errors are passed to E.
    ''' </summary>
    Private Sub initExtendedConfiguration()
        If varExtendedConfiguration Is Nothing Then
            Try
                ' GetElementsByTagName searches all descendants, while SetValue and RemoveValue
                ' use SelectSingleNode, which matches direct children only.
                Dim ssnlist As Xml.XmlNodeList = mvarItemRoot.GetElementsByTagName("ExtendedConfiguration")
                If ssnlist.Count > 0 Then
                    Dim txtConfiguration As String = ssnlist.Item(0).InnerText
                    If txtConfiguration Is Nothing = False Then
                        If txtConfiguration <> String.Empty Then
                            varExtendedConfiguration = ObjectFromBase64(Of GenericConfiguration)(txtConfiguration)
                        End If
                    End If
                End If
                If varExtendedConfiguration Is Nothing Then
                    varExtendedConfiguration = New GenericConfiguration
                End If
            Catch ex As Exception
                E(ex)
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Any key lookup rule, such as a missing key, is GenericConfiguration's.
    ''' </summary>
    Public Function GetValue(Of T)(ByVal key As String) As T Implements IQueryTableStyle.GetValue
        initExtendedConfiguration()
        Return varExtendedConfiguration.GetValue(Of T)(key)
    End Function
    ''' <summary>
    ''' Updates the cache, then writes the whole configuration, not just this key, back as one
    ''' base64 CDATA block and saves.
    ''' </summary>
    Public Sub SetValue(ByVal key As String, ByVal value As Object) Implements IQueryTableStyle.SetValue
        Dim txtConfiguration As String = Nothing
        initExtendedConfiguration()
        varExtendedConfiguration.SetValue(key, value)
        Dim ssnConf As Xml.XmlNode = mvarItemRoot.SelectSingleNode("ExtendedConfiguration")
        If ssnConf Is Nothing Then
            ' Created through QueryDocument so the node belongs to mvarItemRoot's document;
            ' AppendChild rejects nodes from another document.
            ssnConf = QueryDocument.CreateElement("ExtendedConfiguration")
            mvarItemRoot.AppendChild(ssnConf)
        End If
        txtConfiguration = ObjectToBase64(varExtendedConfiguration)
        ssnConf.InnerXml = String.Format("<![CDATA[{0}]]>", txtConfiguration)
        Call QueryStaticReport.SaveDocument()

    End Sub
    ''' <summary>
    ''' Same rewrite as SetValue, but SaveDocument is not called here.
    ''' </summary>
    Public Sub RemoveValue(ByVal key As String) Implements IQueryTableStyle.RemoveValue
        Dim txtConfiguration As String = Nothing
        initExtendedConfiguration()
        varExtendedConfiguration.Values.Remove(key)
        Dim ssnConf As Xml.XmlNode = mvarItemRoot.SelectSingleNode("ExtendedConfiguration")
        If ssnConf Is Nothing Then
            ssnConf = QueryDocument.CreateElement("ExtendedConfiguration")
            mvarItemRoot.AppendChild(ssnConf)
        End If
        txtConfiguration = ObjectToBase64(varExtendedConfiguration)
        ssnConf.InnerXml = String.Format("<![CDATA[{0}]]>", txtConfiguration)
    End Sub

#End Region

End Class

''' <summary>
''' Ordered list of panels that keeps a reference to its QueryStaticReportGroup; QueryStaticReport
''' and Client are reached through that group.
''' </summary>
Public Class QueryStaticReportPanels
    Inherits BaseCollectionObject

#Region " Member Variables"

    Private mvarQueryStaticReportGroup As QueryStaticReportGroup

#End Region

#Region " Class constructor"

    Public Sub New(ByRef MyQueryStaticReportGroup As QueryStaticReportGroup)
        mvarQueryStaticReportGroup = MyQueryStaticReportGroup
    End Sub

#End Region

#Region " Collection Members"

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            ObjectType = ObjectTypeEnum.QueryStaticReportPanels
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ModuleName = Me.GetType.Name
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryStaticReportPanel
        Get
            Return CType(List(MyIndex), QueryStaticReportPanel)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first panel whose ItemName matches with case-sensitive binary comparison, or
    ''' Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryStaticReportPanel
        Get
            Dim d As QueryStaticReportPanel
            For Each d In List
                If d.ItemName = MyItemName Then Return d
            Next
            Return Nothing
        End Get
    End Property

#End Region

#Region " Basic Properties"

    ReadOnly Property QueryStaticReportGroup() As QueryStaticReportGroup
        Get
            Return mvarQueryStaticReportGroup
        End Get
    End Property

    ''' <summary>
    ''' Throws if the collection was built with a Nothing group.
    ''' </summary>
    ReadOnly Property QueryStaticReport() As QueryStaticReport
        Get
            Return mvarQueryStaticReportGroup.QueryStaticReport
        End Get
    End Property

    ReadOnly Property Client() As Client
        Get
            Return QueryStaticReport.Client
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' A new name is appended and its index returned; for example, with "a" at index 0, adding "b"
    ''' returns 1. If the name already exists nothing is inserted, and IndexOf of the passed object
    ''' is returned.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryStaticReportPanel) As Integer
        If CheckingExistingItem(MyCategory.ItemName) = False Then
            ' Insert a record in 'myIndex' position.
            Insert(List.Count, MyCategory)
            Add = List.Count - 1
        Else
            Add = IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryStaticReportPanel)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As QueryStaticReportPanel)
        List.Remove(MyCategory)
    End Sub

    Public Function Contains(ByVal MyCategory As QueryStaticReportPanel) As Boolean
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' String.Equals is ordinal and case-sensitive, so "A" and "a" count as different items.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim i As Integer
        If Count <= 0 Then Return False
        For i = 0 To Count - 1
            Dim oMember As QueryStaticReportPanel = Item(i)
            If oMember.ItemName.Equals(Key) Then Return True
        Next
        Return False
    End Function

#End Region

End Class

''' <summary>
''' Ordered list of reports under a StaticReport, with the same name-keyed add, lookup and duplicate
''' rules as the panel collection.
''' </summary>
Public Class QueryStaticReports
    Inherits BaseCollectionObject

#Region " Member Variables"

    Private mvarStaticReport As StaticReport

#End Region

#Region " Class constructor"

    Public Sub New(ByRef MyStaticReport As StaticReport)
        mvarStaticReport = MyStaticReport
    End Sub

#End Region

#Region " Collection Members"

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            ObjectType = ObjectTypeEnum.QueryStaticReports
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ModuleName = Me.GetType.Name
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryStaticReport
        Get
            Return CType(List(MyIndex), QueryStaticReport)
        End Get
    End Property

    ''' <summary>
    ''' Linear search; the first report with an equal ItemName wins.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryStaticReport
        Get
            Dim d As QueryStaticReport
            For Each d In List
                If d.ItemName = MyItemName Then Return d
            Next
            Return Nothing
        End Get
    End Property

#End Region

#Region " Basic Properties"

    ReadOnly Property StaticReport() As StaticReport
        Get
            Return mvarStaticReport
        End Get
    End Property

    ReadOnly Property Client() As Client
        Get
            Return StaticReport.Client
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Duplicate names are not inserted; IndexOf of the passed object is returned instead.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryStaticReport) As Integer
        If CheckingExistingItem(MyCategory.ItemName) = False Then
            ' Insert a record in 'myIndex' position.
            Insert(List.Count, MyCategory)
            Add = List.Count - 1
        Else
            Add = IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryStaticReport)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As QueryStaticReport)
        List.Remove(MyCategory)
    End Sub

    Public Function Contains(ByVal MyCategory As QueryStaticReport) As Boolean
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' Ordinal, case-sensitive comparison, checked in list order.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim i As Integer
        If Count <= 0 Then Return False
        For i = 0 To Count - 1
            Dim oMember As QueryStaticReport = Item(i)
            If oMember.ItemName.Equals(Key) Then Return True
        Next
        Return False
    End Function

#End Region

End Class
