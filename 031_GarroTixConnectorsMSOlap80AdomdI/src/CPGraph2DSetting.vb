' Wraps one XML element that holds a single 2D graph style, and keeps that element holding eight
' part elements, each read through its own part object built with this setting as its parent. Each
' constructor stores the root and then calls InitialiseDocument. That method creates any missing
' part elements, builds the part objects from the element children and then asks for a save. A
' save goes to the Client when one was supplied and is otherwise raised as OnSaveDocument. Both
' SetnnerXML overloads clear the part fields before replacing the children, so the rebuild starts
' again from the new XML.
Option Explicit On
Option Strict On

Public Class CPGraph2DSetting

    ''' <summary>
    ''' Raised by SaveDocument only when there is no Client, so whoever holds a client-less setting
    ''' must handle it to persist changes.
    ''' </summary>
    Public Event OnSaveDocument()

    ''' <summary>
    ''' The element this setting reads and writes: its first attribute holds the name and its
    ''' element children hold the parts.
    ''' </summary>
    Private mvarItemRoot As Xml.XmlElement

    ''' <summary>
    ''' Each part field stays Nothing until InitialiseDocument finds or creates the matching
    ''' element.
    ''' </summary>
    Private mvarCPGraph2DChart As CPGraph2DChart
    Private mvarCPGraph2DChartArea As CPGraph2DChartArea
    Private mvarCPGraph2DFooter As CPGraph2DFooter
    Private mvarCPGraph2DHeader As CPGraph2DHeader
    Private mvarCPGraph2DLegend As CPGraph2DLegend
    Private mvarCPGraph2DChartLabel As CPGraph2DChartLabel
    Private mvarCPGraph2DPlotArea As CPGraph2DPlotArea
    Private mvarCPGraph2DVisualEffects As CPGraph2DVisualEffects

    ''' <summary>
    ''' May be Nothing; it decides whether SaveDocument calls the client or raises OnSaveDocument.
    ''' </summary>
    Private mvarClient As Client

    ''' <summary>
    ''' Every save request made by this setting goes to MyClient.SaveGraphSettingsDocument.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client, ByVal MyItemRoot As Xml.XmlElement)
        mvarClient = MyClient
        mvarItemRoot = MyItemRoot

        InitialiseDocument()
    End Sub

    ''' <summary>
    ''' With no client, every save becomes the OnSaveDocument event. The save made inside this
    ''' constructor reaches no handler, because none can be attached before New returns.
    ''' </summary>
    Public Sub New(ByVal MyItemRoot As Xml.XmlElement)
        mvarClient = Nothing
        mvarItemRoot = MyItemRoot

        InitialiseDocument()
    End Sub

    Public Sub Refresh()
    End Sub

    ''' <summary>
    ''' Example: a root holding only Header and Legend elements skips the first block. The scan
    ''' wraps those two, and the gap-filling steps append and wrap the other six in the order Chart,
    ''' ChartArea, Footer, ChartLabel, PlotArea, VisualEffects.
    ''' </summary>
    Private Sub InitialiseDocument()
        ' Any exception ends the setup quietly; parts built before it stay set and the later ones
        ' stay Nothing.
        Try
            'We need to create a new Report&Graph style
            If (mvarItemRoot.ChildNodes.Count <= 0) AndAlso (mvarItemRoot.OwnerDocument IsNot Nothing) Then
                'Creating CPGraph2DChart
                Dim xmlElement As Xml.XmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DChart).Name)
                mvarItemRoot.AppendChild(xmlElement)
                'Creating CPGraph2DChartArea
                xmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DChartArea).Name)
                mvarItemRoot.AppendChild(xmlElement)
                'Creating CPGraph2DFooter
                xmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DFooter).Name)
                mvarItemRoot.AppendChild(xmlElement)
                'Creating CPGraph2DHeader
                xmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DHeader).Name)
                mvarItemRoot.AppendChild(xmlElement)
                'Creating CPGraph2DLegend
                xmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DLegend).Name)
                mvarItemRoot.AppendChild(xmlElement)
                'Creating CPGraph2DPlotArea
                xmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DPlotArea).Name)
                mvarItemRoot.AppendChild(xmlElement)
                'Creating CPGraph2DVisualEffects
                xmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DVisualEffects).Name)
                mvarItemRoot.AppendChild(xmlElement)
                'Creating CPGraph2DChartLabel
                xmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DChartLabel).Name)
                mvarItemRoot.AppendChild(xmlElement)
            End If
            If (mvarItemRoot.ChildNodes.Count > 0) Then
                ' Children that are not elements, such as comments or whitespace, are skipped.
                For Each xmlChildNode As Xml.XmlNode In mvarItemRoot.ChildNodes
                    Dim xmlItemNode As Xml.XmlElement = TryCast(xmlChildNode, Xml.XmlElement)
                    If xmlItemNode Is Nothing Then Continue For

                    Dim xmlItemNodeName As String = xmlItemNode.Name

                    ' Matching is an exact, case-sensitive comparison of the element name with the
                    ' class name. Unknown names are ignored, and when a name repeats, the later
                    ' element replaces the earlier wrapper.
                    If (xmlItemNodeName = GetType(CPGraph2DChart).Name) Then
                        mvarCPGraph2DChart = New CPGraph2DChart(Me, xmlItemNode)
                    ElseIf (xmlItemNodeName = GetType(CPGraph2DChartArea).Name) Then
                        mvarCPGraph2DChartArea = New CPGraph2DChartArea(Me, xmlItemNode)
                    ElseIf (xmlItemNodeName = GetType(CPGraph2DFooter).Name) Then
                        mvarCPGraph2DFooter = New CPGraph2DFooter(Me, xmlItemNode)
                    ElseIf (xmlItemNodeName = GetType(CPGraph2DHeader).Name) Then
                        mvarCPGraph2DHeader = New CPGraph2DHeader(Me, xmlItemNode)
                    ElseIf (xmlItemNodeName = GetType(CPGraph2DLegend).Name) Then
                        mvarCPGraph2DLegend = New CPGraph2DLegend(Me, xmlItemNode)
                    ElseIf (xmlItemNodeName = GetType(CPGraph2DPlotArea).Name) Then
                        mvarCPGraph2DPlotArea = New CPGraph2DPlotArea(Me, xmlItemNode)
                    ElseIf (xmlItemNodeName = GetType(CPGraph2DVisualEffects).Name) Then
                        mvarCPGraph2DVisualEffects = New CPGraph2DVisualEffects(Me, xmlItemNode)
                    ElseIf (xmlItemNodeName = GetType(CPGraph2DChartLabel).Name) Then
                        mvarCPGraph2DChartLabel = New CPGraph2DChartLabel(Me, xmlItemNode)
                    End If
                Next

                ' When no exception occurs, each part still missing after the scan gets a new
                ' empty element appended at the end of the root, so all eight fields end up set.
                If (mvarCPGraph2DChart Is Nothing) Then
                    Dim xmlElement As Xml.XmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DChart).Name)
                    mvarItemRoot.AppendChild(xmlElement)
                    mvarCPGraph2DChart = New CPGraph2DChart(Me, xmlElement)
                End If

                If (mvarCPGraph2DChartArea Is Nothing) Then
                    Dim xmlElement As Xml.XmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DChartArea).Name)
                    mvarItemRoot.AppendChild(xmlElement)
                    mvarCPGraph2DChartArea = New CPGraph2DChartArea(Me, xmlElement)
                End If

                If (mvarCPGraph2DFooter Is Nothing) Then
                    Dim xmlElement As Xml.XmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DFooter).Name)
                    mvarItemRoot.AppendChild(xmlElement)
                    mvarCPGraph2DFooter = New CPGraph2DFooter(Me, xmlElement)
                End If

                If (mvarCPGraph2DHeader Is Nothing) Then
                    Dim xmlElement As Xml.XmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DHeader).Name)
                    mvarItemRoot.AppendChild(xmlElement)
                    mvarCPGraph2DHeader = New CPGraph2DHeader(Me, xmlElement)
                End If

                If (mvarCPGraph2DLegend Is Nothing) Then
                    Dim xmlElement As Xml.XmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DLegend).Name)
                    mvarItemRoot.AppendChild(xmlElement)
                    mvarCPGraph2DLegend = New CPGraph2DLegend(Me, xmlElement)
                End If

                If (mvarCPGraph2DChartLabel Is Nothing) Then
                    Dim xmlElement As Xml.XmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DChartLabel).Name)
                    mvarItemRoot.AppendChild(xmlElement)
                    mvarCPGraph2DChartLabel = New CPGraph2DChartLabel(Me, xmlElement)
                End If

                If (mvarCPGraph2DPlotArea Is Nothing) Then
                    Dim xmlElement As Xml.XmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DPlotArea).Name)
                    mvarItemRoot.AppendChild(xmlElement)
                    mvarCPGraph2DPlotArea = New CPGraph2DPlotArea(Me, xmlElement)
                End If

                If (mvarCPGraph2DVisualEffects Is Nothing) Then
                    Dim xmlElement As Xml.XmlElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DVisualEffects).Name)
                    mvarItemRoot.AppendChild(xmlElement)
                    mvarCPGraph2DVisualEffects = New CPGraph2DVisualEffects(Me, xmlElement)
                End If
            End If
        Catch ex As Exception : End Try

        ' The save runs even when setup failed, and its own failure is swallowed too, so neither
        ' constructor nor SetnnerXML sees an exception from here.
        Try
            Call SaveDocument()
        Catch ex As Exception : End Try
    End Sub

    Friend ReadOnly Property ItemRoot() As Xml.XmlElement
        Get
            Return mvarItemRoot
        End Get
    End Property

    Public ReadOnly Property Client As Client
        Get
            Return mvarClient
        End Get
    End Property

    ''' <summary>
    ''' The comparison ignores case, so "default" and "Default" both give True. ItemName returns ""
    ''' rather than Nothing, so ToUpper always has a string.
    ''' </summary>
    Public ReadOnly Property IsDefault As Boolean
        Get
            If (Me.ItemName.ToUpper.Equals("DEFAULT")) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The getter reads only the first attribute, and only when it is named exactly "name". For
    ''' example, an element with id="1" first and name="A" after it reads as "". A missing, empty or
    ''' whitespace-only value also reads as "".
    ''' </summary>
    Public Property ItemName As String
        Get
            If (mvarItemRoot Is Nothing) Then
                Return ""
            ElseIf (mvarItemRoot.Attributes.Count <= 0) Then
                Return ""
            ElseIf (mvarItemRoot.Attributes(0).Name <> "name") Then
                Return ""
            ElseIf (mvarItemRoot.Attributes(0).Value Is Nothing) Then
                Return ""
            ElseIf (mvarItemRoot.Attributes(0).Value.Trim = "") Then
                Return ""
            Else
                Return mvarItemRoot.Attributes(0).Value
            End If
        End Get
        Set(ByVal value As String)
            If (mvarItemRoot Is Nothing) Then
                Exit Property
            Else
                mvarItemRoot.SetAttribute("name", value)
                ' Moves the name attribute to index 0, because the getter inspects only
                ' Attributes(0). Without this, a root whose name came after another attribute
                ' would still read as "".
                mvarItemRoot.Attributes.Prepend(mvarItemRoot.GetAttributeNode("name"))

                ' Each rename is saved at once; when there is no root, the value is dropped
                ' without a save.
                SaveDocument()
            End If
        End Set
    End Property

    Public ReadOnly Property CPGraph2DChart As CPGraph2DChart
        Get
            Return mvarCPGraph2DChart
        End Get
    End Property

    Public ReadOnly Property CPGraph2DChartArea As CPGraph2DChartArea
        Get
            Return mvarCPGraph2DChartArea
        End Get
    End Property

    Public ReadOnly Property CPGraph2DFooter As CPGraph2DFooter
        Get
            Return mvarCPGraph2DFooter
        End Get
    End Property

    Public ReadOnly Property CPGraph2DHeader As CPGraph2DHeader
        Get
            Return mvarCPGraph2DHeader
        End Get
    End Property

    Public ReadOnly Property CPGraph2DLegend As CPGraph2DLegend
        Get
            Return mvarCPGraph2DLegend
        End Get
    End Property

    Public ReadOnly Property CPGraph2DChartLabel As CPGraph2DChartLabel
        Get
            Return mvarCPGraph2DChartLabel
        End Get
    End Property

    Public ReadOnly Property CPGraph2DPlotArea As CPGraph2DPlotArea
        Get
            Return mvarCPGraph2DPlotArea
        End Get
    End Property

    Public ReadOnly Property CPGraph2DVisualEffects As CPGraph2DVisualEffects
        Get
            Return mvarCPGraph2DVisualEffects
        End Get
    End Property

    ''' <summary>
    ''' Friend so code inside the assembly can persist a change. A client saves its whole graph
    ''' settings document; without one, only the event is raised.
    ''' </summary>
    Friend Sub SaveDocument()
        If (Me.Client IsNot Nothing) Then
            Me.Client.SaveGraphSettingsDocument()
        Else
            RaiseEvent OnSaveDocument()
        End If
    End Sub

    ''' <summary>
    ''' Returns the children only, not the root's attributes, so the name is not included; with no
    ''' root the result is "".
    ''' </summary>
    Public Function GetInnerXML() As String
        Dim mvarDefault As String = ""

        If (mvarItemRoot Is Nothing) Then
            Return mvarDefault
        Else
            Return mvarItemRoot.InnerXml
        End If
    End Function

    ''' <summary>
    ''' A Nothing or empty argument, or a missing root, leaves everything unchanged.
    ''' </summary>
    Public Sub SetnnerXML(ByVal MyInnerXml As String)

        If (MyInnerXml Is Nothing) Then
            Exit Sub
        End If

        If (MyInnerXml = "") Then
            Exit Sub
        End If

        If (mvarItemRoot Is Nothing) Then
            Exit Sub
        End If

        ' The fields must be cleared because the gap-filling step only fills fields that are
        ' Nothing. Otherwise a part absent from the new XML would keep its old wrapper around a
        ' detached element.
        If (mvarCPGraph2DChart IsNot Nothing) Then : mvarCPGraph2DChart = Nothing : End If
        If (mvarCPGraph2DChartArea IsNot Nothing) Then : mvarCPGraph2DChartArea = Nothing : End If
        If (mvarCPGraph2DFooter IsNot Nothing) Then : mvarCPGraph2DFooter = Nothing : End If
        If (mvarCPGraph2DHeader IsNot Nothing) Then : mvarCPGraph2DHeader = Nothing : End If
        If (mvarCPGraph2DLegend IsNot Nothing) Then : mvarCPGraph2DLegend = Nothing : End If
        If (mvarCPGraph2DChartLabel IsNot Nothing) Then : mvarCPGraph2DChartLabel = Nothing : End If
        If (mvarCPGraph2DPlotArea IsNot Nothing) Then : mvarCPGraph2DPlotArea = Nothing : End If
        If (mvarCPGraph2DVisualEffects IsNot Nothing) Then : mvarCPGraph2DVisualEffects = Nothing : End If

        ' Replaces all children but keeps the root's attributes, so ItemName survives. Malformed
        ' XML throws here; the previous children and parts are restored before the exception is
        ' passed on.
        Dim oldInnerXml As String = mvarItemRoot.InnerXml
        Try
            mvarItemRoot.InnerXml = MyInnerXml
        Catch ex As Exception
            mvarItemRoot.InnerXml = oldInnerXml
            InitialiseDocument()
            Throw
        End Try

        ' This saves the new XML as given. InitialiseDocument then appends any part elements it
        ' lacks and saves again.
        SaveDocument()

        InitialiseDocument()
    End Sub

    ''' <summary>
    ''' Replaces the children and then renames the setting; the same empty-argument and missing-root
    ''' checks apply.
    ''' </summary>
    Public Sub SetnnerXML(ByVal MyNewName As String, ByVal MyInnerXml As String)

        If (MyInnerXml Is Nothing) Then
            Exit Sub
        End If

        If (MyInnerXml = "") Then
            Exit Sub
        End If

        If (mvarItemRoot Is Nothing) Then
            Exit Sub
        End If

        If (mvarCPGraph2DChart IsNot Nothing) Then : mvarCPGraph2DChart = Nothing : End If
        If (mvarCPGraph2DChartArea IsNot Nothing) Then : mvarCPGraph2DChartArea = Nothing : End If
        If (mvarCPGraph2DFooter IsNot Nothing) Then : mvarCPGraph2DFooter = Nothing : End If
        If (mvarCPGraph2DHeader IsNot Nothing) Then : mvarCPGraph2DHeader = Nothing : End If
        If (mvarCPGraph2DLegend IsNot Nothing) Then : mvarCPGraph2DLegend = Nothing : End If
        If (mvarCPGraph2DChartLabel IsNot Nothing) Then : mvarCPGraph2DChartLabel = Nothing : End If
        If (mvarCPGraph2DPlotArea IsNot Nothing) Then : mvarCPGraph2DPlotArea = Nothing : End If
        If (mvarCPGraph2DVisualEffects IsNot Nothing) Then : mvarCPGraph2DVisualEffects = Nothing : End If

        mvarItemRoot.InnerXml = MyInnerXml
        ' The InnerXml assignment keeps the root's attributes, so the rename updates the existing
        ' name attribute and saves. InitialiseDocument then rebuilds the parts and saves once
        ' more.
        Me.ItemName = MyNewName

        InitialiseDocument()
    End Sub

End Class
