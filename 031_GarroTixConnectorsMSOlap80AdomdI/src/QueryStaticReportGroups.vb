' Turns XML elements from a static report definition into objects and keeps one attribute of that
' XML in step with an object property. QueryStaticReportGroup takes a QueryStaticReportGroup
' element and checks its leading name attribute. It then finds the QueryStaticReportPanels child
' and builds a panel for each valid QueryStaticReportPanel element under it, reading or writing a
' Lag attribute on the same element. QueryStaticReportGroups and QueryStaticReportKPIs are lists
' that skip adding an item whose name is already present. QueryStaticReportKPI reads CDATA child
' elements into fields and marks itself valid only when the required ones are filled. A group
' needs its root element, from the constructor or ItemRoot, before any panels can load.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ParserQuery
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CommandGroupMDX.MDXParser
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Windows.Forms

Public Class QueryStaticReportGroup
    Inherits BaseObject

#Region "Variables"

    Private mvarQueryStaticReport As QueryStaticReport
    Private mvarQueryStaticReportPanels As QueryStaticReportPanels
    ''' <summary>
    ''' The XML element this group was built from; InitialiseDocument reads it and the Lag setter
    ''' writes back into it.
    ''' </summary>
    Private mvarItemRoot As XmlElement
    ''' <summary>
    ''' The QueryStaticReportPanels child element found under the root, or Nothing when there is
    ''' none; the panels getter rebuilds the panel list from it.
    ''' </summary>
    Private mvarItemQueryDashBoardPanels As XmlElement
    ''' <summary>
    ''' Starts at 0 and is overwritten only by a non-empty Lag attribute or by the Lag setter.
    ''' </summary>
    Private mvarLag As Int32

#End Region

#Region "Costructors"

    ''' <summary>
    ''' Builds a group with no XML, so there is no panel element and the panel list stays empty
    ''' until ItemRoot is assigned.
    ''' </summary>
    Public Sub New(ByRef MyQueryStaticReport As QueryStaticReport)
        Me.mvarObjectType = ObjectTypeEnum.QueryStaticReportGroup
        mvarQueryStaticReport = MyQueryStaticReport
        mvarQueryStaticReportPanels = New QueryStaticReportPanels(Me)
        Me.mvarLag = 0
    End Sub

    ''' <summary>
    ''' Chains to the first constructor so the report link, empty panel list and Lag of 0 exist
    ''' before InitialiseDocument parses the element.
    ''' </summary>
    Public Sub New(ByRef MyQueryStaticReport As QueryStaticReport, ByVal MyItemRoot As XmlElement)
        Me.New(MyQueryStaticReport)
        Me.mvarItemRoot = MyItemRoot
        InitialiseDocument()
    End Sub

#End Region

#Region "Properties"


    Public ReadOnly Property QueryStaticReportPanels() As QueryStaticReportPanels
        Get
            ' The list is rebuilt whenever it is empty, so an XML panel element with no valid
            ' panels is scanned again on each access.
            If mvarQueryStaticReportPanels.Count = 0 Then
                mvarQueryStaticReportPanels = New QueryStaticReportPanels(Me)
                If mvarItemQueryDashBoardPanels Is Nothing Then Return mvarQueryStaticReportPanels
                If mvarItemQueryDashBoardPanels.ChildNodes Is Nothing Then Return mvarQueryStaticReportPanels
                If mvarItemQueryDashBoardPanels.ChildNodes.Count <= 0 Then Return mvarQueryStaticReportPanels

                Dim ElementQueryDashBoardPanel As XmlElement
                Dim QueryDashBoardPanel As QueryStaticReportPanel

                ' SelectNodes("*") returns only element children, so text, comments and CDATA
                ' under the panel element are never cast to XmlElement.
                For Each ElementQueryDashBoardPanel In mvarItemQueryDashBoardPanels.SelectNodes("*")
                    Select Case ElementQueryDashBoardPanel.Name
                        Case "QueryStaticReportPanel"
                            QueryDashBoardPanel = New QueryStaticReportPanel(Me, ElementQueryDashBoardPanel)
                            ' A panel whose own document check fails is dropped without error, so
                            ' the list can be shorter than the number of QueryStaticReportPanel
                            ' elements.
                            If QueryDashBoardPanel.IsValidDocument Then
                                mvarQueryStaticReportPanels.Add(QueryDashBoardPanel)
                            End If
                    End Select
                Next
            End If
            Return mvarQueryStaticReportPanels
        End Get
    End Property

    Public ReadOnly Property QueryStaticReport() As QueryStaticReport
        Get
            Return mvarQueryStaticReport
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Resets validity and the panel list, then checks the root step by step and returns at the
    ''' first failure, so IsValidDocument becomes True only after every check passes. Any exception
    ''' is swallowed and leaves whatever state was reached.
    ''' </summary>
    Private Sub InitialiseDocument()

        Try
            mvarIsValidDocument = False
            mvarItemQueryDashBoardPanels = Nothing
            mvarQueryStaticReportPanels = New QueryStaticReportPanels(Me)

            If mvarItemRoot Is Nothing Then
                Return
            End If
            ' The element name is compared exactly, so a case variant such as
            ' queryStaticReportGroup is rejected.
            If mvarItemRoot.Name <> "QueryStaticReportGroup" Then
                Return
            End If


            If (mvarItemRoot.ChildNodes.Count <= 0) Then
                Return
            End If

            If (mvarItemRoot.Attributes.Count <= 0) Then
                Return
            End If
            ' The name attribute must come first among the attributes. An element such as Lag="2"
            ' name="x" fails here even though it has a name.
            If Not (mvarItemRoot.Attributes(0).Name.Equals("name")) Then
                Return
            End If

            mvarItemName = mvarItemRoot.Attributes("name").Value
            ' A name made only of whitespace counts as missing and leaves the group invalid.
            If mvarItemName.Trim.Equals("") Then
                Return
            End If

            Dim ElementPanelsGroup As XmlNode

            ' When the root has several QueryStaticReportPanels children, the last one found is
            ' used.
            For Each ElementPanelsGroup In mvarItemRoot.ChildNodes
                Select Case ElementPanelsGroup.Name
                    Case "QueryStaticReportPanels"
                        mvarItemQueryDashBoardPanels = CType(ElementPanelsGroup, XmlElement)
                End Select
            Next

            ' A group whose panel element is missing or empty stays invalid, although its name has
            ' already been read.
            If mvarItemQueryDashBoardPanels Is Nothing Then Return
            If mvarItemQueryDashBoardPanels.ChildNodes Is Nothing Then Return
            If mvarItemQueryDashBoardPanels.ChildNodes.Count <= 0 Then Return

            Dim ResultQueryDashBoardPanels As QueryStaticReportPanels
            ' Reading the property here loads the panels right away: the list was just reset to
            ' empty, so the getter rebuilds it from the element found above.
            ResultQueryDashBoardPanels = Me.QueryStaticReportPanels

            ' Validity is set before Lag is handled, so if Lag fails to parse the group stays
            ' valid and Lag keeps its earlier value.
            mvarIsValidDocument = True
            ' With only the name attribute present, a Lag attribute holding the current value
            ' (normally "0") is added to the source XML itself.
            If mvarItemRoot.Attributes.Count = 1 Then
                mvarItemRoot.SetAttribute("Lag", mvarLag.ToString)
            ElseIf mvarItemRoot.Attributes.Count > 1 Then
                ' Lag is read only when it is exactly the second attribute. If it appears later,
                ' it is ignored and no new attribute is written.
                If mvarItemRoot.Attributes.Item(1).Name.Equals("Lag") Then
                    If mvarItemRoot.Attributes("Lag").Value <> "" Then
                        ' XmlConvert.ToInt32 throws on text such as "1.5" or "abc". The
                        ' surrounding Catch absorbs that, and Lag is left unchanged.
                        mvarLag = XmlConvert.ToInt32(mvarItemRoot.Attributes("Lag").Value)
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    Public Property Lag() As Int32
        Get
            Return mvarLag
        End Get
        Set(ByVal value As Int32)
            mvarLag = value
            ' With no root element, SetAttribute raises an exception that is swallowed, so the new
            ' value is kept only in memory.
            Try
                mvarItemRoot.SetAttribute("Lag", mvarLag.ToString)
            Catch ex As Exception

            End Try
        End Set
    End Property

#End Region

#Region "Internals Properties"

    Friend Property ItemRoot() As XmlElement
        Get
            Return mvarItemRoot
        End Get
        Set(ByVal Value As XmlElement)
            mvarItemRoot = Value
            ' Assigning a new element reparses it completely, which replaces the panel list and
            ' recomputes validity.
            Me.InitialiseDocument()
        End Set
    End Property


#End Region

End Class

#Region "QueryStaticReportGropus"

''' <summary>
''' Holds the groups of one static report. Add skips a group whose name is already present, while
''' Insert places a group at any position with no such check.
''' </summary>
Public Class QueryStaticReportGroups
    Inherits BaseCollectionObject

#Region "Variables"

    Private mvarQueryStaticReport As QueryStaticReport

#End Region

#Region " Constructors "

    Public Sub New(ByRef MyQueryStaticReport As QueryStaticReport)
        mvarQueryStaticReport = MyQueryStaticReport
    End Sub


#End Region

#Region "Properties"

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryStaticReportGroups
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property


    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryStaticReportGroup
        Get
            Return CType(List.Item(MyIndex), QueryStaticReportGroup)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryStaticReportGroup
        Get
            Dim ReportGroup As QueryStaticReportGroup
            For Each ReportGroup In List
                ' Returns the first group whose ItemName matches, or Nothing when none does,
                ' including when the list is empty.
                If ReportGroup.ItemName = MyItemName Then
                    Return ReportGroup
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property QueryStaticReport() As QueryStaticReport
        Get
            Return mvarQueryStaticReport
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            ' Passes through to the owning report, so it fails if the collection was built with no
            ' report.
            Return Me.mvarQueryStaticReport.Client
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' When the name is new, the group is appended and its index is Count - 1. When a group with
    ''' that name already exists, nothing is inserted and IndexOf of the passed object is returned.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryStaticReportGroup) As Integer
        If CheckingExistingItem(MyCategory.ItemName) = False Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    ''' <summary>
    ''' Adds without the name check that Add performs, so calling it directly can store two groups
    ''' with the same name.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryStaticReportGroup)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As QueryStaticReportGroup)
        List.Remove(MyCategory)
    End Sub

    Public Function Contains(ByVal MyCategory As QueryStaticReportGroup) As Boolean
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' Name comparison uses String.Equals, which is ordinal and case-sensitive, so "Sales" and
    ''' "sales" are treated as different groups.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        Dim i As Integer
        Dim ResultQueryStaticReportGroup As QueryStaticReportGroup
        For i = 0 To Count - 1
            ResultQueryStaticReportGroup = Me.Item(i)
            If ResultQueryStaticReportGroup.ItemName.Equals(Key) Then Return True
        Next
        Return False
    End Function

#End Region

End Class

#End Region

#Region "QueryStaticReportKPI"

''' <summary>
''' Holds one KPI definition read from an XML element. After construction it is read-only, and
''' IsValid reports whether the required fields were found.
''' </summary>
Public Class QueryStaticReportKPI

#Region "Variables"

    Private mvarName As String
    Private mvarStatusExpression As String
    Private mvarTrendExpression As String
    Private mvarKPIMeasureNameStatus As String
    Private mvarKPIMeasureNameTrend As String
    Private mvarStatusGraphic As String
    Private mvarTrendGraphic As String
    Private mvarIsKPITrend As Boolean
    Private mvarIsKPIStatus As Boolean

    ''' <summary>
    ''' Set to True only at the end of InitialiseDocument, after every required field has passed its
    ''' check.
    ''' </summary>
    Private mvarIsValid As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' All strings start as "" and both flags as False, so fields whose elements are missing keep
    ''' those values and fail the validity checks.
    ''' </summary>
    Public Sub New(ByRef MyItemRoot As XmlElement)
        MyBase.New()
        mvarName = ""
        mvarStatusExpression = ""
        mvarTrendExpression = ""
        mvarKPIMeasureNameStatus = ""
        mvarKPIMeasureNameTrend = ""
        mvarIsKPITrend = False
        mvarIsKPIStatus = False
        mvarIsValid = False
        mvarStatusGraphic = ""
        mvarTrendGraphic = ""
        Me.InitialiseDocument(MyItemRoot)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Reads each child element of the KPI node. A later element with the same name overwrites an
    ''' earlier one. An exception stops parsing and leaves the KPI invalid.
    ''' </summary>
    Private Sub InitialiseDocument(ByRef MyItemRoot As XmlElement)
        Try
            mvarIsValid = False
            If MyItemRoot Is Nothing Then
                Return
            End If
            If MyItemRoot.ChildNodes Is Nothing Then
                Return
            End If
            If MyItemRoot.ChildNodes.Count <= 0 Then
                Return
            End If

            Dim ElementSubNode As XmlNode
            Dim ElementName As String

            Dim cDataSection As XmlCDataSection

            For Each ElementSubNode In MyItemRoot.ChildNodes
                ' Names are upper-cased on both sides, so <statusexpression> and
                ' <StatusExpression> are treated alike.
                ElementName = ElementSubNode.Name.ToUpper

                If ElementName = "Name".ToUpper Then
                    If ElementSubNode.ChildNodes Is Nothing Then Continue For
                    If ElementSubNode.ChildNodes.Count <= 0 Then Continue For
                    ' A value is taken only when the first child is a CDATA section. Plain text
                    ' content such as <Name>Sales</Name> is ignored, and the field stays "".
                    If ElementSubNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                        cDataSection = CType(ElementSubNode.ChildNodes.Item(0), XmlCDataSection)
                        mvarName = cDataSection.Value
                    End If
                ElseIf ElementName = "StatusExpression".ToUpper Then
                    If ElementSubNode.ChildNodes Is Nothing Then Continue For
                    If ElementSubNode.ChildNodes.Count <= 0 Then Continue For
                    If ElementSubNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                        cDataSection = CType(ElementSubNode.ChildNodes.Item(0), XmlCDataSection)
                        mvarStatusExpression = cDataSection.Value
                    End If
                ElseIf ElementName = "TrendExpression".ToUpper Then
                    If ElementSubNode.ChildNodes Is Nothing Then Continue For
                    If ElementSubNode.ChildNodes.Count <= 0 Then Continue For
                    If ElementSubNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                        cDataSection = CType(ElementSubNode.ChildNodes.Item(0), XmlCDataSection)
                        mvarTrendExpression = cDataSection.Value
                    End If
                ElseIf ElementName = "StatusGraphic".ToUpper Then
                    If ElementSubNode.ChildNodes Is Nothing Then Continue For
                    If ElementSubNode.ChildNodes.Count <= 0 Then Continue For
                    If ElementSubNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                        cDataSection = CType(ElementSubNode.ChildNodes.Item(0), XmlCDataSection)
                        mvarStatusGraphic = cDataSection.Value
                    End If
                ElseIf ElementName = "TrendGraphic".ToUpper Then
                    If ElementSubNode.ChildNodes Is Nothing Then Continue For
                    If ElementSubNode.ChildNodes.Count <= 0 Then Continue For
                    If ElementSubNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                        cDataSection = CType(ElementSubNode.ChildNodes.Item(0), XmlCDataSection)
                        mvarTrendGraphic = cDataSection.Value
                    End If
                ElseIf ElementName = "KPIMeasureNameStatus".ToUpper Then
                    If ElementSubNode.ChildNodes Is Nothing Then Continue For
                    If ElementSubNode.ChildNodes.Count <= 0 Then Continue For
                    If ElementSubNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                        cDataSection = CType(ElementSubNode.ChildNodes.Item(0), XmlCDataSection)
                        mvarKPIMeasureNameStatus = cDataSection.Value
                    End If
                ElseIf ElementName = "KPIMeasureNameTrend".ToUpper Then
                    If ElementSubNode.ChildNodes Is Nothing Then Continue For
                    If ElementSubNode.ChildNodes.Count <= 0 Then Continue For
                    If ElementSubNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                        cDataSection = CType(ElementSubNode.ChildNodes.Item(0), XmlCDataSection)
                        mvarKPIMeasureNameTrend = cDataSection.Value
                    End If

                ElseIf ElementName = "IsKPITrend".ToUpper Then
                    If ElementSubNode.ChildNodes Is Nothing Then Continue For
                    If ElementSubNode.ChildNodes.Count <= 0 Then Continue For
                    If ElementSubNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                        cDataSection = CType(ElementSubNode.ChildNodes.Item(0), XmlCDataSection)
                        ' Only "true" in any letter case sets the flag. "FALSE", "1", "yes" or any
                        ' other text all give False.
                        Select Case cDataSection.Value.ToUpper
                            Case "TRUE"
                                mvarIsKPITrend = True
                            Case "FALSE"
                                mvarIsKPITrend = False
                            Case Else
                                mvarIsKPITrend = False
                        End Select
                    End If

                ElseIf ElementName = "IsKPIStatus".ToUpper Then
                    If ElementSubNode.ChildNodes Is Nothing Then Continue For
                    If ElementSubNode.ChildNodes.Count <= 0 Then Continue For
                    If ElementSubNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                        cDataSection = CType(ElementSubNode.ChildNodes.Item(0), XmlCDataSection)
                        Select Case cDataSection.Value.ToUpper
                            Case "TRUE"
                                mvarIsKPIStatus = True
                            Case "FALSE"
                                mvarIsKPIStatus = False
                            Case Else
                                mvarIsKPIStatus = False
                        End Select
                    End If

                End If


            Next

            ' The name, both expressions and both measure names must all be non-empty, while the
            ' two graphics are optional. For example, a KPI with those five filled and only its
            ' second flag element reading "True" is valid, but the same KPI with both flags False
            ' is not.
            If mvarName = "" Then Return
            If mvarStatusExpression = "" Then Return
            If mvarTrendExpression = "" Then Return
            If mvarKPIMeasureNameStatus = "" Then Return
            If mvarKPIMeasureNameTrend = "" Then Return
            If ((Me.mvarIsKPITrend = True) OrElse (Me.mvarIsKPIStatus = True)) = False Then Return
            mvarIsValid = True

        Catch ex As Exception

        End Try

    End Sub

    Public ReadOnly Property IsValid() As Boolean
        Get
            Return mvarIsValid
        End Get
    End Property

#End Region

#Region "Properties"

    Public ReadOnly Property Name() As String
        Get
            Return mvarName
        End Get
    End Property

    Public ReadOnly Property StatusExpression() As String
        Get
            Return mvarStatusExpression
        End Get
    End Property

    Public ReadOnly Property TrendExpression() As String
        Get
            Return mvarTrendExpression
        End Get
    End Property

    Public ReadOnly Property KPIMeasureNameStatus() As String
        Get
            Return mvarKPIMeasureNameStatus
        End Get
    End Property

    Public ReadOnly Property KPIMeasureNameTrend() As String
        Get
            Return mvarKPIMeasureNameTrend
        End Get
    End Property

    Public ReadOnly Property IsKPITrend() As Boolean
        Get
            Return mvarIsKPITrend
        End Get
    End Property

    Public ReadOnly Property IsKPIStatus() As Boolean
        Get
            Return mvarIsKPIStatus
        End Get
    End Property

    Public ReadOnly Property StatusGraphic() As String
        Get
            Return Me.mvarStatusGraphic
        End Get
    End Property

    Public ReadOnly Property TrendGraphic() As String
        Get
            Return Me.mvarTrendGraphic
        End Get
    End Property

#End Region

End Class


''' <summary>
''' Holds KPI definitions. Add skips duplicate names, and lookups run by name or by expression text.
''' </summary>
Public Class QueryStaticReportKPIs
    Inherits System.Collections.CollectionBase

#Region "Methods"

    ''' <summary>
    ''' When no KPI has this name, it is appended and Count - 1 is returned. When the name is
    ''' already present, nothing is added and the position of the passed object is returned.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryStaticReportKPI) As Integer
        If CheckingExistingItem(MyCategory.Name) = False Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryStaticReportKPI)
        List.Insert(MyIndex, MyCategory)
    End Sub

#End Region

#Region "Properties"

    Default Public ReadOnly Property Item(ByVal Index As Integer) As QueryStaticReportKPI
        Get
            Return CType(List.Item(Index), QueryStaticReportKPI)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first KPI whose Name matches exactly (ordinal, case-sensitive), or Nothing when
    ''' there is no match or the list is empty.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyName As String) As QueryStaticReportKPI
        Get
            If Count <= 0 Then Return Nothing
            Dim i As Integer
            Dim ReportObjectKPI As QueryStaticReportKPI
            For i = 0 To Count - 1
                ReportObjectKPI = Me.Item(i)
                If (ReportObjectKPI.Name.Equals(MyName)) Then Return ReportObjectKPI
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The match is made against each KPI's StatusExpression, returning the first KPI whose
    ''' expression text equals the argument, or Nothing.
    ''' </summary>
    Public ReadOnly Property KPIMeasureNameStatus(ByVal MyName As String) As QueryStaticReportKPI
        Get
            If Count <= 0 Then Return Nothing
            Dim i As Integer
            Dim ReportObjectKPI As QueryStaticReportKPI
            For i = 0 To Count - 1
                ReportObjectKPI = Me.Item(i)
                If (ReportObjectKPI.StatusExpression.Equals(MyName)) Then Return ReportObjectKPI
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The match is made against each KPI's TrendExpression, returning the first match or Nothing.
    ''' </summary>
    Public ReadOnly Property KPIMeasureNameTrend(ByVal MyName As String) As QueryStaticReportKPI
        Get
            If Count <= 0 Then Return Nothing
            Dim i As Integer
            Dim ReportObjectKPI As QueryStaticReportKPI
            For i = 0 To Count - 1
                ReportObjectKPI = Me.Item(i)
                If (ReportObjectKPI.TrendExpression.Equals(MyName)) Then Return ReportObjectKPI
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As QueryStaticReportKPI)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As QueryStaticReportKPI) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As QueryStaticReportKPI) As Integer
        Return List.IndexOf(Category)
    End Function

    ''' <summary>
    ''' Private duplicate check used only by Add, so Insert can still store KPIs with the same name.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal MyName As String) As Boolean
        If Count <= 0 Then Return False
        Dim i As Integer
        Dim ReportObjectKPI As QueryStaticReportKPI
        For i = 0 To Count - 1
            ReportObjectKPI = Me.Item(i)
            If (ReportObjectKPI.Name.Equals(MyName)) Then Return True
        Next
        Return False
    End Function

#End Region

End Class


#End Region
