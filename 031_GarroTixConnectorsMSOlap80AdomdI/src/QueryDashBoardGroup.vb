' Builds a dashboard group from a QueryDashBoardGroup XML element of its dashboard's document,
' keeping a collection of panels read from that element's QueryDashBoardPanels child. Validation
' checks the element's name, its attributes and the panels container, then loads the panels and
' reads or writes the Lag attribute. Register and unregister calls edit the same XML tree through
' the dashboard's QueryDocument and then ask the dashboard to save, so the in-memory objects and
' the document have to be kept in step. A companion collection holds the groups of one dashboard
' and finds them by name ignoring case; the group's navigation properties walk that collection.
Option Strict On
Option Explicit On 

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parsers
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parsers.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.Xml

'''  QueryDashBoardGroup 
Public Class QueryDashBoardGroup
    Inherits BaseObject

    Private mvarQueryDashBoard As QueryDashBoard
    Private mvarQueryDashBoardPanels As QueryDashBoardPanels
    ''' <summary>
    ''' The QueryDashBoardGroup element this group was built from; Lag writes and panel registration
    ''' change it directly.
    ''' </summary>
    Private mvarItemRoot As XmlElement
    ''' <summary>
    ''' The QueryDashBoardPanels child found during validation, or created when the first panel is
    ''' registered.
    ''' </summary>
    Private mvarItemQueryDashBoardPanels As XmlElement
    ''' <summary>
    ''' Starts at 0; read from the Lag attribute during validation and written back whenever it is
    ''' set.
    ''' </summary>
    Private mvarLag As Integer

    ''' <summary>
    ''' Reads no XML; the second constructor or the ItemRoot setter supplies the element and runs
    ''' validation.
    ''' </summary>
    Public Sub New(ByRef MyQueryDashBoard As QueryDashBoard)
        MyBase.New()
        mvarObjectType = ObjectTypeEnum.QueryDashboardGroup
        mvarQueryDashBoard = MyQueryDashBoard
        mvarQueryDashBoardPanels = New QueryDashBoardPanels(Me)
        mvarLag = 0
    End Sub

    Public Sub New(ByRef MyQueryDashBoard As QueryDashBoard, ByVal MyItemRoot As XmlElement)
        Me.New(MyQueryDashBoard)
        mvarItemRoot = MyItemRoot
        InitialiseDocument()
    End Sub

    Public ReadOnly Property QueryDashBoardPanels() As QueryDashBoardPanels
        Get
            ' Loads lazily and only while the collection is empty, so a group whose panels were
            ' all rejected scans its XML again on each read.
            If mvarQueryDashBoardPanels.Count = 0 Then
                Dim mvartItemChild As XmlElement
                Dim mvartItemNode As XmlNode
                Dim mvarNewPanel As QueryDashBoardPanel

                If mvarQueryDashBoardPanels Is Nothing Then mvarQueryDashBoardPanels = New QueryDashBoardPanels(Me)
                If mvarItemQueryDashBoardPanels Is Nothing Then Return mvarQueryDashBoardPanels
                If mvarItemQueryDashBoardPanels.ChildNodes Is Nothing Then Return mvarQueryDashBoardPanels
                If mvarItemQueryDashBoardPanels.ChildNodes.Count <= 0 Then Return mvarQueryDashBoardPanels
                ' Only element children of the panels element are read; comment or text
                ' nodes are skipped.
                For Each mvartItemNode In mvarItemQueryDashBoardPanels.ChildNodes
                    mvartItemChild = TryCast(mvartItemNode, XmlElement)
                    ' Only elements named QueryDashBoardPanel are taken, and a panel is kept only
                    ' if it validates itself against its element.
                    If mvartItemChild IsNot Nothing AndAlso mvartItemChild.Name = "QueryDashBoardPanel" Then
                        mvarNewPanel = New QueryDashBoardPanel(Me, mvartItemChild)
                        If mvarNewPanel.IsValidDocument Then mvarQueryDashBoardPanels.Add(mvarNewPanel)
                    End If
                Next
            End If
            Return mvarQueryDashBoardPanels
        End Get
    End Property

    Public ReadOnly Property FirstQueryDocumentGroup() As QueryDashBoardGroup
        Get
            ' Indexes the dashboard's group list directly.
            Return QueryDashBoard.QueryDashBoardGroups(0)
        End Get
    End Property

    ''' <summary>
    ''' Finds this group by reference in the dashboard's list; Nothing when it is first or not in
    ''' the list.
    ''' </summary>
    Public ReadOnly Property PreviousQueryDocumentGroup() As QueryDashBoardGroup
        Get
            For j As Integer = 0 To QueryDashBoard.QueryDashBoardGroups.Count - 1
                If QueryDashBoard.QueryDashBoardGroups(j) Is Me Then
                    If j > 0 Then Return QueryDashBoard.QueryDashBoardGroups(j - 1)
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same search as the previous-group lookup; Nothing when this group is last or not in the
    ''' list.
    ''' </summary>
    Public ReadOnly Property NextQueryDocumentGroup() As QueryDashBoardGroup
        Get
            For j As Integer = 0 To QueryDashBoard.QueryDashBoardGroups.Count - 1
                If QueryDashBoard.QueryDashBoardGroups(j) Is Me Then
                    If j < (QueryDashBoard.QueryDashBoardGroups.Count - 1) Then Return QueryDashBoard.QueryDashBoardGroups(j + 1)
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property LastQueryDocumentGroup() As QueryDashBoardGroup
        Get
            ' Indexes the last entry of the dashboard's group list directly.
            Return QueryDashBoard.QueryDashBoardGroups(QueryDashBoard.QueryDashBoardGroups.Count - 1)
        End Get
    End Property

    Public ReadOnly Property QueryDashBoard() As QueryDashBoard
        Get
            Return mvarQueryDashBoard
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return QueryDashBoard.Client
        End Get
    End Property

    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            ' Built once and then cached, so panels added or removed later do not change it; e.g.
            ' name "Sales" with 3 panels gives a Name line and a "Panels : 3" line.
            If mvarShortTooltip = "" Then
                Dim mvartItemChild As QueryDashBoardPanel
                Dim j As Integer = 0

                mvarShortTooltip = "Name          : " & ItemName & vbNewLine
                If QueryDashBoardPanels Is Nothing Then Return mvarShortTooltip
                If QueryDashBoardPanels.Count <= 0 Then Return mvarShortTooltip
                For Each mvartItemChild In QueryDashBoardPanels
                    j += 1
                Next
                ' The Panels line is added only when at least one panel was counted.
                If j > 0 Then mvarShortTooltip = mvarShortTooltip & "Panels         : " & j.ToString & vbNewLine
            End If
            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Accepts the element only if it is named QueryDashBoardGroup, has child nodes, has "name" as
    ''' its first attribute with a non-blank value, and contains a QueryDashBoardPanels child that
    ''' has child nodes.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            mvarIsValidDocument = False
            If mvarItemRoot Is Nothing Then Return
            If mvarItemRoot.Name <> "QueryDashBoardGroup" Then Return
            If mvarItemRoot.ChildNodes.Count <= 0 Then Return
            If mvarItemRoot.Attributes.Count <= 0 Then Return
            ' Attribute order matters: name must be first, and Lag is read below only when it is
            ' the second attribute.
            If Not mvarItemRoot.Attributes(0).Name.Equals("name") Then Return
            mvarItemName = mvarItemRoot.Attributes("name").Value
            If mvarItemName.Trim.Equals("") Then Return
            Dim mvarCollectionName As String
            Dim mvartItemChild As XmlElement
            ' If several QueryDashBoardPanels children exist, the last one found is kept.
            For Each mvartItemChild In mvarItemRoot.ChildNodes
                mvarCollectionName = mvartItemChild.Name
                If mvarCollectionName = "QueryDashBoardPanels" Then
                    mvarItemQueryDashBoardPanels = mvartItemChild
                End If
            Next
            If mvarItemQueryDashBoardPanels Is Nothing Then Return
            If mvarItemQueryDashBoardPanels.ChildNodes Is Nothing Then Return
            If mvarItemQueryDashBoardPanels.ChildNodes.Count <= 0 Then Return

            ' Reading the property fills the panel collection from the container just found; the
            ' local variable is not used further.
            Dim mvarTempCubes As QueryDashBoardPanels = QueryDashBoardPanels
            mvarIsValidDocument = True
            ' A group with only the name attribute gets a Lag attribute written from the current
            ' value, 0 for a new group. A non-integer Lag makes XmlConvert throw after the group
            ' was already marked valid, so it stays valid with the lag unchanged.
            If mvarItemRoot.Attributes.Count = 1 Then
                mvarItemRoot.SetAttribute("Lag", mvarLag.ToString)
            ElseIf mvarItemRoot.Attributes.Count > 1 Then
                If mvarItemRoot.Attributes(1).Name.Equals("Lag") Then
                    If mvarItemRoot.Attributes("Lag").Value <> "" Then
                        mvarLag = XmlConvert.ToInt32(mvarItemRoot.Attributes("Lag").Value)
                    End If
                End If
            End If
        Catch ex As Exception
            'mvarErrorInfo is disabled for InitialiseDocument() method
        End Try
    End Sub

    Public Property Lag() As Integer
        Get
            Return mvarLag
        End Get
        Set(ByVal value As Integer)
            ' The value is kept in memory even when writing the attribute fails, e.g. when no
            ' element has been assigned.
            mvarLag = value
            Try
                mvarItemRoot.SetAttribute("Lag", mvarLag.ToString)
            Catch ex As Exception
                'mvarErrorInfo is disabled for Lag() property
            End Try
        End Set
    End Property

    Public Sub OnLagChanged(MyLag As Decimal)
        ' Convert.ToInt32 rounds a Decimal half to even, so 2.5 becomes 2 and 3.5 becomes 4.
        Me.Lag = Convert.ToInt32(MyLag)
    End Sub

    Friend Property ItemRoot() As XmlElement
        Get
            Return mvarItemRoot
        End Get
        Set(ByVal value As XmlElement)
            ' Assigning a new element revalidates the group against it.
            mvarItemRoot = value
            InitialiseDocument()
        End Set
    End Property

    ''' <summary>
    ''' Returns True without touching the XML when a panel with the same name is already in the
    ''' collection.
    ''' </summary>
    Public Function RegisterQueryDocumentPanel(ByRef MyQueryDocumentPanel As QueryDashBoardPanel, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        If mvarQueryDashBoardPanels IsNot Nothing Then
            If mvarQueryDashBoardPanels.Count > 0 Then
                Dim mvartTempItem As QueryDashBoardPanel
                For Each mvartTempItem In mvarQueryDashBoardPanels
                    If mvartTempItem.ItemName = MyQueryDocumentPanel.ItemName Then Return True  'Panel yet registered
                Next
            End If
        End If

        Try
            If mvarItemQueryDashBoardPanels Is Nothing Then
                ' Every node is created from the dashboard's own QueryDocument, as AppendChild
                ' accepts only nodes of the document that owns the parent.
                mvarItemQueryDashBoardPanels = QueryDashBoard.QueryDocument.CreateElement("QueryDashBoardPanels")
                mvarItemRoot.AppendChild(mvarItemQueryDashBoardPanels)
            End If

            Dim mvarItem, mvarItemParentElement As XmlElement
            ' Builds a skeleton panel: name, empty description, Lag "0", an Unknown panel type,
            ' empty Server, Database and Cube names, an MdxCommand holding an empty CDATA section,
            ' and empty query, parameter and layout containers.
            mvarItemParentElement = QueryDashBoard.QueryDocument.CreateElement("QueryDashBoardPanel")
            mvarItemParentElement.SetAttribute("name", MyQueryDocumentPanel.ItemName)
            mvarItemParentElement.SetAttribute("description", "")
            mvarItemParentElement.SetAttribute("Lag", "0")
            mvarItemQueryDashBoardPanels.AppendChild(mvarItemParentElement)

            '<PanelType value="Unknown"/>
            mvarItem = QueryDashBoard.QueryDocument.CreateElement("PanelType")
            mvarItem.SetAttribute("value", QueryPanelTypeEnum.Unknown.ToString)
            mvarItemParentElement.AppendChild(mvarItem)

            '<Server name=""/>
            mvarItem = QueryDashBoard.QueryDocument.CreateElement("Server")
            mvarItem.SetAttribute("name", "")
            mvarItemParentElement.AppendChild(mvarItem)

            '<Database name=""/>
            mvarItem = QueryDashBoard.QueryDocument.CreateElement("Database")
            mvarItem.SetAttribute("name", "")
            mvarItemParentElement.AppendChild(mvarItem)

            '<Cube name=""/>
            mvarItem = QueryDashBoard.QueryDocument.CreateElement("Cube")
            mvarItem.SetAttribute("name", "")
            mvarItemParentElement.AppendChild(mvarItem)

            '<MdxCommand/>
            mvarItem = QueryDashBoard.QueryDocument.CreateElement("MdxCommand")
            mvarItemParentElement.AppendChild(mvarItem)

            Dim mvarDataElement As XmlCDataSection
            mvarDataElement = QueryDashBoard.QueryDocument.CreateCDataSection("")
            mvarItem.AppendChild(mvarDataElement)

            '<QueryInternalQueries/>
            mvarItem = QueryDashBoard.QueryDocument.CreateElement("QueryInternalQueries")
            mvarItemParentElement.AppendChild(mvarItem)

            '<QueryParameters/>
            mvarItem = QueryDashBoard.QueryDocument.CreateElement("QueryParameters")
            mvarItemParentElement.AppendChild(mvarItem)

            '<QueryLayouts/>
            mvarItem = QueryDashBoard.QueryDocument.CreateElement("QueryLayouts")
            mvarItemParentElement.AppendChild(mvarItem)

            ' The document is saved before the panel receives its element. The panel is not added
            ' to this group's panel collection here. An exception falls through the Catch, so the
            ' function returns False.
            QueryDashBoard.SaveDocument()
            MyQueryDocumentPanel.ItemRoot = mvarItemParentElement
            Return True
        Catch ex As Exception
            'mvarErrorInfo is disabled for RegisterQueryDocumentPanel() method
        End Try
    End Function

    ''' <summary>
    ''' Returns False when either the XML container or the panel collection is empty, when no panel
    ''' name matches, or when removal throws.
    ''' </summary>
    Public Function UnRegisterQueryLayoutPanel(ByRef MyPanel As QueryDashBoardPanel, ByRef MyErrorInfo As VirtualErrorInfoBase, Optional ByVal MySave As Boolean = True) As Boolean
        If mvarItemQueryDashBoardPanels Is Nothing Then Return False
        If mvarItemQueryDashBoardPanels.ChildNodes Is Nothing Then Return False
        If mvarItemQueryDashBoardPanels.ChildNodes.Count <= 0 Then Return False
        If MyPanel Is Nothing Then Return False
        If mvarQueryDashBoardPanels Is Nothing Then Return False
        If mvarQueryDashBoardPanels.Count <= 0 Then Return False

        Dim mvarDelete As Boolean = False
        Dim j As Integer

        For j = 0 To mvarQueryDashBoardPanels.Count - 1
            ' Names are matched ignoring case, but the removals below use the passed panel object
            ' and its own element.
            If mvarQueryDashBoardPanels(j).ItemName.ToUpper.Equals(MyPanel.ItemName.ToUpper) Then
                mvarDelete = True
                Exit For
            End If
        Next
        Try
            If mvarDelete Then
                ' RemoveChild throws if the element is not a child of this container; the Catch
                ' then makes the function return False.
                If MyPanel.ItemRoot IsNot Nothing Then mvarItemQueryDashBoardPanels.RemoveChild(MyPanel.ItemRoot)
                mvarQueryDashBoardPanels.Remove(MyPanel)
                ' MyPanel is passed ByRef, so this clears the caller's variable too.
                If Not MyPanel Is Nothing Then MyPanel = Nothing
                ' Callers removing several panels can pass False and save once at the end.
                If MySave = True Then QueryDashBoard.SaveDocument()
                Return True
            End If
        Catch ex As Exception
            'mvarErrorInfo is disabled for UnRegisterQueryLayoutPanel() method
        End Try
    End Function

    Public Function UnRegisterQueryLayoutPanels(ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        If mvarItemQueryDashBoardPanels Is Nothing Then Return False
        If mvarItemQueryDashBoardPanels.ChildNodes Is Nothing Then Return False
        If mvarItemQueryDashBoardPanels.ChildNodes.Count <= 0 Then Return False
        If mvarQueryDashBoardPanels Is Nothing Then Return False
        If mvarQueryDashBoardPanels.Count <= 0 Then Return False

        Try
            ' XmlElement.RemoveAll removes the container's attributes as well as all its panel
            ' elements.
            mvarItemQueryDashBoardPanels.RemoveAll()
            mvarQueryDashBoardPanels.Clear()
            QueryDashBoard.SaveDocument()
            Return True
        Catch ex As Exception
            'mvarErrorInfo is disabled for UnRegisterQueryLayoutPanels() method
        End Try
    End Function

    ''' <summary>
    ''' Returns the lowest free name "PanelN", e.g. with Panel1 and Panel3 present it returns
    ''' Panel2; the comparison is case-sensitive.
    ''' </summary>
    Public Function GetQueryDocumentPanelName() As String
        Dim j As Integer
        If QueryDashBoardPanels.Count <= 0 Then
            Return "Panel1"
        Else
            For j = 1 To 100000
                Dim mvarPanelName As String = "Panel" & j.ToString
                Dim mvarIsYet As Boolean = False
                For i As Integer = 0 To QueryDashBoardPanels.Count - 1
                    If QueryDashBoardPanels(i).ItemName.Equals(mvarPanelName) Then
                        mvarIsYet = True
                        Exit For
                    End If
                Next
                If Not mvarIsYet Then Return mvarPanelName
                ' After 100000 taken names, a name built from a GUID is used instead.
                If j = 100000 Then
                    mvarPanelName = "Panel" & Strings.GuidHelper.GetGUID(False, False)
                    Return mvarPanelName
                End If
            Next
            Return "Panel" & Strings.GuidHelper.GetGUID(False, False)
        End If
    End Function


End Class

'''  QueryDashBoardGroups 
Public Class QueryDashBoardGroups
    Inherits CPBaseCollection(Of QueryDashBoardGroup)
    Private mvarQueryDashBoard As QueryDashBoard

    Public Sub New(ByRef MyQueryDashBoard As QueryDashBoard)
        mvarQueryDashBoard = MyQueryDashBoard
    End Sub

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryDashboardGroups
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    ''' <summary>
    ''' Matches ItemName ignoring case by upper-casing both sides; Nothing when the collection is
    ''' empty or nothing matches.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As QueryDashBoardGroup
        Get
            With Me
                If .Count <= 0 Then Return Nothing
                For Each mvarItem As QueryDashBoardGroup In Me
                    If mvarItem.ItemName.ToUpper.Equals(Mykey.ToUpper) Then Return mvarItem
                Next
                Return Nothing
            End With
        End Get
    End Property


    Public ReadOnly Property QueryDashBoard() As QueryDashBoard
        Get
            Return mvarQueryDashBoard
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarQueryDashBoard.Client
        End Get
    End Property

End Class
