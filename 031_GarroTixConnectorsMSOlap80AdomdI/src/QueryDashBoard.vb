' Keeps a dashboard of query groups and their panels in step with an XML file whose name ends in
' ".dashboard-cfg". The constructors find that file from a path, from a name and folder, or from a
' client XML element. VersionSwitch.IsStableVersion then picks the loader: InitialiseDocument
' checks the root, caches the group, LinkedParameters and Comments elements and writes the file
' back, while Init runs LoadDoc, ParseDocument and BuildXmlDocument. Linked parameters live under
' a LinkedParameters element as LinkedParameter entries naming a group, a panel and a parameter,
' and each entry may hold a nested list of secondary entries. The LinkedParameters property turns
' these entries into QueryParameter objects cached in mvarLinkedParameters, and the rename,
' register and remove methods edit the cached XML elements in place before SaveDocument writes the
' whole document to ItemFile.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Xml
Imports GarroTix.Utility
Imports GarroTix.Common.Version
Imports GarroTixInteropAdomdQueryContext
Imports Garrotix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames


Public Class QueryDashBoard
    Inherits BaseObject

    ''' <summary>
    ''' Element names for the linked-parameter section. ELEMENT_LINKED_PARAMETERS names both the
    ''' top-level container and the nested list inside each entry, and every reader and writer below
    ''' matches these exact strings, so changing one changes the file format.
    ''' </summary>
    Const ELEMENT_LINKED_PARAMETERS As String = "LinkedParameters"
    Const ELEMENT_LINKED_PARAMETER As String = "LinkedParameter"
    Const ELEMENT_LINKED_PARAMETER_NAME As String = "LinkedParameterName"

    'Định nghĩa BIẾN CLIENT kiểu biến
    Private mvarClient As Client
    ''' <summary>
    ''' Layout direction, written to the root as the "Direction" attribute. It starts as Horizontal,
    ''' and InitialiseDocument falls back to Horizontal for any value it does not recognise.
    ''' </summary>
    Private mvarDirection As QueryDocumentDirection

    ''' <summary>
    ''' The loaded or built XML document. Every cached element below belongs to it, and SaveDocument
    ''' writes the whole of it to ItemFile.
    ''' </summary>
    Private mvarQueryDocument As CubePlayerXmlDocument

    ''' <summary>
    ''' Set only after ValidateProjectElement accepts the element, either in the client-element
    ''' constructor or in the ClientElement setter.
    ''' </summary>
    Private mvarClientElement As XmlElement
    ''' <summary>
    ''' The QueryDashBoard root element. Sections that are missing (LinkedParameters, Comments,
    ''' QueryDashBoardGroups) get appended here, so methods that create them need this field set
    ''' first.
    ''' </summary>
    Private mvarItemRoot As XmlElement
    ''' <summary>
    ''' The QueryDashBoardGroups element. The QueryDashBoardGroups property builds group objects
    ''' from its children, and the register and unregister methods add and remove its children.
    ''' </summary>
    Private mvarItemQueryDashBoardGroups As XmlElement

    ''' <summary>
    ''' Cache of primary linked parameters built by the LinkedParameters getter. A Nothing or empty
    ''' list means the next read scans the XML again, so methods that edit the section clear it.
    ''' </summary>
    Private mvarLinkedParameters As ArrayList
    ''' <summary>
    ''' The LinkedParameters XML element behind the cache. When it is Nothing, every
    ''' linked-parameter edit method returns at once, except AddLinkedParameters, which creates it.
    ''' </summary>
    Private mvarLinkedParametersItem As XmlElement
    ''' <summary>
    ''' The Comments element. ItemComments reads and writes the text held in its first child when
    ''' that child is a CDATA section.
    ''' </summary>
    Private mvarItemComments As XmlElement

    Private mvarSolutionQueryElement As XmlElement
    ''' <summary>
    ''' Group objects. The base constructor creates the collection empty, ParseDocument replaces it,
    ''' and the QueryDashBoardGroups getter fills it lazily from mvarItemQueryDashBoardGroups.
    ''' </summary>
    Private mvarQueryDashBoardGroups As QueryDashBoardGroups
    Private mvarIsTempDashBoard As Boolean

    ''' <summary>
    ''' Starts as Registered. In this class it is read only to choose the type line of LongTooltip.
    ''' </summary>
    Private mvarType As DashBoardType

    ''' <summary>
    ''' Set only by the constructor that takes partOfDynamicDocument, and only after the file path
    ''' has resolved.
    ''' </summary>
    Private mvarPartOfDynamicDocument As Boolean = False

    '29.06.2010. - Constructor
    Sub New(ByRef MyClient As Client)

        ' Every other constructor chains to this one first, so the group collection exists and
        ' Direction and Type have their defaults before any file is read.
        MyBase.New()

        mvarObjectType = ObjectTypeEnum.QueryDashboard

        mvarClient = MyClient
        mvarDirection = QueryDocumentDirection.Horizontal
        mvarIsTempDashBoard = False
        ' Created here so the QueryDashBoardGroups getter can call Count on a fresh object before
        ' any document is loaded.
        mvarQueryDashBoardGroups = New QueryDashBoardGroups(Me)
        mvarType = DashBoardType.Registered
    End Sub


    ''' <summary>
    ''' When the file exists, the name is the file name with its extension cut off, and the location
    ''' is its folder. For example, "C:\dash\Sales.dashboard-cfg" gives location "C:\dash" and name
    ''' "Sales".
    ''' </summary>
    Sub New(ByRef MyClient As Client, ByVal MyItemFile As String)

        '29.06.2010. - Constructor
        Me.New(MyClient)

        Dim fiFile As New System.IO.FileInfo(MyItemFile)

        If fiFile.Exists Then
            mvarItemFile = MyItemFile
            mvarItemLocation = fiFile.DirectoryName
            mvarItemName = fiFile.Name.Remove(fiFile.Name.Length - fiFile.Extension.Length)
        End If

        ' These two exits stop construction before any load when the path did not resolve, leaving
        ' no document and an empty group collection.
        If mvarItemFile = "" Then Exit Sub

        If mvarItemLocation = "" Then Exit Sub

        mvarItemFile = MyItemFile

        ' InitialiseDocument reads the file, checks the root attributes and saves the file back.
        ' Init loads the file, parses it into group objects and rebuilds the XML from those
        ' objects.
        If VersionSwitch.IsStableVersion Then
            InitialiseDocument()
        Else
            Init()
        End If

    End Sub
    ''' <summary>
    ''' Resolves and loads the file exactly as the single-path constructor does.
    ''' </summary>
    Sub New(ByRef MyClient As Client, ByVal MyItemFile As String, ByVal RO As String, ByVal bRO As Boolean)

        '29.06.2010. - Constructor
        Me.New(MyClient)

        Dim fiFile As New System.IO.FileInfo(MyItemFile)

        If fiFile.Exists Then
            mvarItemFile = MyItemFile
            mvarItemLocation = fiFile.DirectoryName
            mvarItemName = fiFile.Name.Remove(fiFile.Name.Length - fiFile.Extension.Length)
        End If

        If mvarItemFile = "" Then Exit Sub

        If mvarItemLocation = "" Then Exit Sub

        mvarItemFile = MyItemFile

        If VersionSwitch.IsStableVersion Then
            InitialiseDocument()
        Else
            Init()
        End If

    End Sub
    ''' <summary>
    ''' Resolves the path the same way as the single-path constructor. It also records whether the
    ''' dashboard belongs to a dynamic document.
    ''' </summary>
    Sub New(ByRef MyClient As Client, ByVal MyItemFile As String, ByVal partOfDynamicDocument As Boolean)

        '29.06.2010. - Constructor
        Me.New(MyClient)

        Dim fiFile As New System.IO.FileInfo(MyItemFile)

        If fiFile.Exists Then
            mvarItemFile = MyItemFile
            mvarItemLocation = fiFile.DirectoryName
            mvarItemName = fiFile.Name.Remove(fiFile.Name.Length - fiFile.Extension.Length)
        End If

        If mvarItemFile = "" Then Exit Sub

        If mvarItemLocation = "" Then Exit Sub

        mvarItemFile = MyItemFile
        ' Recorded only after both exits above are passed, so a file that does not resolve leaves
        ' the flag False.
        mvarPartOfDynamicDocument = partOfDynamicDocument

        If VersionSwitch.IsStableVersion Then
            InitialiseDocument()
        Else
            Init()
        End If

    End Sub

    '23.11.2010.
    Sub New(ByRef MyClient As Client, ByVal MyProjectName As String, ByVal MyProjectLocation As String)
        '04.08.2009.
        '11.05.2010.
        Me.New(MyClient)

        ' Unlike the path constructors, this one keeps the given name and location even when the
        ' file does not exist yet.
        mvarItemName = MyProjectName
        mvarItemLocation = MyProjectLocation

        ' Builds the file path as location + "\" + name + ".dashboard-cfg". For example, name
        ' "Sales" and location "C:\dash" give "C:\dash\Sales.dashboard-cfg".
        mvarItemFile = MyProjectLocation & "\" & MyProjectName & ".dashboard-cfg"

        Dim fiFile As New System.IO.FileInfo(mvarItemFile)

        ' When the file exists, the name is taken again from the file itself. Replace removes
        ' every occurrence of the folder, both slash kinds and the extension text, so
        ' "Sales.dashboard-cfg" becomes "Sales".
        If fiFile.Exists Then
            mvarItemLocation = fiFile.DirectoryName
            mvarItemName = Replace(fiFile.Name, fiFile.DirectoryName, "")
            mvarItemName = Replace(mvarItemName, "\", "")
            mvarItemName = Replace(mvarItemName, "/", "")
            mvarItemName = Replace(mvarItemName, fiFile.Extension, "")
        End If

        ' The path always contains at least "\" plus the extension, so in practice only an empty
        ' location stops here. A file that does not exist still goes on to the loader.
        If mvarItemFile = "" Then Exit Sub
        If mvarItemLocation = "" Then Exit Sub

        If VersionSwitch.IsStableVersion Then
            InitialiseDocument()
        Else
            Init()
        End If

    End Sub
    ''' <summary>
    ''' The element's name and location attributes locate the file. The element is kept, and the
    ''' document loaded, only when that file exists.
    ''' </summary>
    Sub New(ByRef MyClient As Client, ByVal MyClientElement As XmlElement)

        '29.06.2010. - Constructor
        Me.New(MyClient)

        If ValidateProjectElement(MyClientElement) Then
            mvarClientElement = MyClientElement
            If VersionSwitch.IsStableVersion Then
                InitialiseDocument()
            Else
                Init()
            End If
        End If

    End Sub

    '30.08.2010.
    Private Sub Init()
        ' LoadDoc returns Nothing for a file that does not exist, which makes the QueryDocument
        ' getter build a fresh root from the current name, location and direction. Either way the
        ' next line has a root element.
        QueryDocument = LoadDoc(mvarItemFile)
        mvarItemRoot = QueryDocument.DocumentElement
        ' ParseDocument replaces the group collection from the XML, and BuildXmlDocument then
        ' writes those groups back and makes sure a LinkedParameters element exists.
        ' BuildXmlDocument reads mvarQueryDashBoardGroups, so this order is needed.
        ParseDocument(mvarQueryDocument)
        BuildXmlDocument()
    End Sub
    ''' <summary>
    ''' Returns Nothing instead of throwing when the path does not exist. A file that exists but is
    ''' not well-formed XML still throws from Load.
    ''' </summary>
    Private Function LoadDoc(ByVal path As String) As CubePlayerXmlDocument
        Dim doc As CubePlayerXmlDocument = Nothing

        If System.IO.File.Exists(path) Then
            doc = New CubePlayerXmlDocument()
            doc.Load(path)
        End If
        Return doc
    End Function
    Public Sub ResetLinked()

        ' Asks only when the cache holds entries. If the user answers No, nothing changes.
        If ((Not mvarLinkedParameters Is Nothing) AndAlso mvarLinkedParameters.Count > 0) Then
            If MessageBox.Show("You have change parameter." & vbNewLine & "Since you have deined Linked Parameters, Linked Parameters mignt not work correctly any more." & vbNewLine & vbNewLine & "Do you want to reset linked parameters?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Clearing the field and then reading the property at once rebuilds the cache from
                ' the LinkedParameters element. This method does not change that element.
                mvarLinkedParameters = Nothing
                Dim al As Object = LinkedParameters
            End If
        End If

    End Sub

    '26.11.2010.
    Public Sub ResetLinkedParameters(ByVal GroupName As String, ByVal PanelOldName As String, ByVal PanelNewName As String)


        ' Renames a panel inside the linked-parameter XML. Every top-level entry and every nested
        ' entry whose group equals GroupName and whose panel equals PanelOldName gets
        ' PanelNewName. Comparisons here use Equals, so they are case-sensitive, unlike
        ' PanelChanged. Any exception is caught and discarded.
        Try

            Dim bChanged As Boolean = False

            ' The method goes on only when the cache already holds entries, so callers need to
            ' have read LinkedParameters first.
            If mvarLinkedParameters.Count = 0 Then Exit Sub
            If mvarLinkedParametersItem Is Nothing Then Exit Sub
            If mvarLinkedParametersItem.ChildNodes Is Nothing Then Exit Sub
            If mvarLinkedParametersItem.ChildNodes.Count <= 0 Then Exit Sub

            ' Each top-level entry is scanned in full, and renaming happens after its children
            ' have been read, because the group, panel and nested-list children may come in any
            ' order.
            For Each el0 As XmlElement In mvarLinkedParametersItem.ChildNodes

                If el0.Name.Equals(ELEMENT_LINKED_PARAMETER) AndAlso el0.ChildNodes.Count > 0 Then

                    Dim GroupElName0 As String = String.Empty
                    Dim PanelElName0 As String = String.Empty
                    Dim ItemElName0 As String = String.Empty

                    Dim GroupElement0 As XmlElement = Nothing
                    Dim PanelElement0 As XmlElement = Nothing

                    For Each elem As XmlElement In el0.ChildNodes

                        Select Case elem.Name

                            Case "QueryDashBoardGroup"

                                ' A name is read only when "name" is the first attribute. So
                                ' <QueryDashBoardPanel name="P1"/> is read, while
                                ' <QueryDashBoardPanel id="x" name="P1"/> is skipped. The same
                                ' rule holds in every parser in this class.
                                If Not elem.Attributes Is Nothing AndAlso elem.Attributes.Count > 0 Then

                                    If elem.Attributes(0).Name.Equals("name") Then
                                        GroupElName0 = elem.Attributes("name").Value
                                        GroupElement0 = elem
                                    End If

                                End If

                            Case "QueryDashBoardPanel"

                                If Not elem.Attributes Is Nothing AndAlso elem.Attributes.Count > 0 Then

                                    If elem.Attributes(0).Name.Equals("name") Then
                                        PanelElName0 = elem.Attributes("name").Value
                                        PanelElement0 = elem
                                    End If

                                End If

                            Case ELEMENT_LINKED_PARAMETER_NAME

                                If Not elem.Attributes Is Nothing AndAlso elem.Attributes.Count > 0 Then

                                    If elem.Attributes(0).Name.Equals("name") Then
                                        ItemElName0 = elem.Attributes("name").Value
                                    End If

                                End If

                            ' The nested list of secondary parameters inside one primary entry.
                            ' Each nested LinkedParameter is read with the same three child names.
                            Case ELEMENT_LINKED_PARAMETERS

                                If elem.ChildNodes.Count > 0 Then

                                    For Each Element As XmlElement In elem.ChildNodes

                                        If Element.Name.Equals(ELEMENT_LINKED_PARAMETER) AndAlso Element.ChildNodes.Count > 0 Then

                                            Dim GroupElName As String = String.Empty
                                            Dim PanelElName As String = String.Empty
                                            Dim ItemElName As String = String.Empty

                                            Dim GroupElement As XmlElement = Nothing
                                            Dim PanelElement As XmlElement = Nothing

                                            For Each el As XmlElement In Element.ChildNodes

                                                Select Case el.Name

                                                    Case "QueryDashBoardGroup"

                                                        If Not el.Attributes Is Nothing AndAlso el.Attributes.Count > 0 Then

                                                            If el.Attributes(0).Name.Equals("name") Then
                                                                GroupElName = el.Attributes("name").Value
                                                                GroupElement = el
                                                            End If

                                                        End If

                                                    Case "QueryDashBoardPanel"

                                                        If Not el.Attributes Is Nothing AndAlso el.Attributes.Count > 0 Then

                                                            If el.Attributes(0).Name.Equals("name") Then
                                                                PanelElName = el.Attributes("name").Value
                                                                PanelElement = el
                                                            End If

                                                        End If

                                                    Case ELEMENT_LINKED_PARAMETER_NAME

                                                        If Not el.Attributes Is Nothing AndAlso el.Attributes.Count > 0 Then

                                                            If el.Attributes(0).Name.Equals("name") Then
                                                                ItemElName = el.Attributes("name").Value
                                                            End If

                                                        End If

                                                End Select

                                            Next

                                            ' Nested entries are renamed on their own match,
                                            ' whether or not the primary entry that holds them
                                            ' matches.
                                            If GroupElName.Equals(GroupName) AndAlso PanelElName.Equals(PanelOldName) Then
                                                If Not PanelElement Is Nothing Then
                                                    PanelElement.SetAttribute("name", PanelNewName)
                                                    bChanged = True
                                                End If
                                            End If

                                        End If

                                    Next

                                End If

                        End Select
                    Next

                    ' For example, GroupName "Group1", PanelOldName "Panel2" and PanelNewName
                    ' "Totals" turn <QueryDashBoardPanel name="Panel2"/> into name="Totals" in
                    ' every entry that also names Group1.
                    If GroupElName0.Equals(GroupName) AndAlso PanelElName0.Equals(PanelOldName) Then
                        If Not PanelElement0 Is Nothing Then
                            PanelElement0.SetAttribute("name", PanelNewName)
                            bChanged = True
                        End If
                    End If

                End If

            Next

            ' Runs only when something was renamed. The file is saved, the cache is emptied, and
            ' the property is read again so the cache is rebuilt with GetParameter lookups under
            ' the new panel name.
            If bChanged Then
                SaveDocument()
                If Not mvarLinkedParameters Is Nothing Then mvarLinkedParameters.Clear()
                Dim al As ArrayList = LinkedParameters
            End If

        Catch ex As Exception

        End Try

    End Sub

    '24.11.2010.
    Public ReadOnly Property LinkedParameters() As ArrayList
        Get
            ' Builds the cache once. While mvarLinkedParameters holds entries they are returned
            ' unchanged, so edits to the XML show only after something clears the list. Each
            ' top-level entry with all three names set is resolved through GetParameter against
            ' the live groups, and a clone of the result is added. Its nested entries that resolve
            ' become that clone's LinkedParameters.
            Dim LinkedParamList As ArrayList = Nothing

            ' Created on first read, so the getter never returns Nothing.
            If mvarLinkedParameters Is Nothing Then mvarLinkedParameters = New ArrayList

            ' An empty list falls through to the scan below, so it is rebuilt on every read until
            ' some entry resolves.
            If mvarLinkedParameters.Count > 0 Then Return mvarLinkedParameters

            ' With no section, or an empty section, the empty list is returned.
            If mvarLinkedParametersItem Is Nothing Then Return mvarLinkedParameters
            If mvarLinkedParametersItem.ChildNodes Is Nothing Then Return mvarLinkedParameters
            If mvarLinkedParametersItem.ChildNodes.Count <= 0 Then Return mvarLinkedParameters

            'Individua primary parameters 
            'Individua secondary paremeters

            For Each el0 As XmlElement In mvarLinkedParametersItem.ChildNodes

                If el0.Name.Equals(ELEMENT_LINKED_PARAMETER) AndAlso el0.ChildNodes.Count > 0 Then

                    Dim GroupElName0 As String = String.Empty
                    Dim PanelElName0 As String = String.Empty
                    Dim ItemElName0 As String = String.Empty

                    ' Reset for each primary entry, so one entry's nested list cannot be attached
                    ' to the next entry.
                    LinkedParamList = Nothing

                    For Each elem As XmlElement In el0.ChildNodes

                        Select Case elem.Name

                            Case "QueryDashBoardGroup"

                                If Not elem.Attributes Is Nothing AndAlso elem.Attributes.Count > 0 Then

                                    If elem.Attributes(0).Name.Equals("name") Then
                                        GroupElName0 = elem.Attributes("name").Value
                                    End If

                                End If

                            Case "QueryDashBoardPanel"

                                If Not elem.Attributes Is Nothing AndAlso elem.Attributes.Count > 0 Then

                                    If elem.Attributes(0).Name.Equals("name") Then
                                        PanelElName0 = elem.Attributes("name").Value
                                    End If

                                End If

                            Case ELEMENT_LINKED_PARAMETER_NAME

                                If Not elem.Attributes Is Nothing AndAlso elem.Attributes.Count > 0 Then

                                    If elem.Attributes(0).Name.Equals("name") Then
                                        ItemElName0 = elem.Attributes("name").Value
                                    End If

                                End If

                            Case ELEMENT_LINKED_PARAMETERS

                                If elem.ChildNodes.Count > 0 Then

                                    ' When an entry holds more than one nested LinkedParameters
                                    ' element, each one starts a new list, so only the last one is
                                    ' kept.
                                    If Not LinkedParamList Is Nothing Then LinkedParamList = Nothing
                                    LinkedParamList = New ArrayList

                                    For Each Element As XmlElement In elem.ChildNodes

                                        If Element.Name.Equals(ELEMENT_LINKED_PARAMETER) AndAlso Element.ChildNodes.Count > 0 Then

                                            Dim GroupElName As String = String.Empty
                                            Dim PanelElName As String = String.Empty
                                            Dim ItemElName As String = String.Empty

                                            For Each el As XmlElement In Element.ChildNodes

                                                Select Case el.Name

                                                    Case "QueryDashBoardGroup"

                                                        If Not el.Attributes Is Nothing AndAlso el.Attributes.Count > 0 Then

                                                            If el.Attributes(0).Name.Equals("name") Then
                                                                GroupElName = el.Attributes("name").Value
                                                            End If

                                                        End If

                                                    Case "QueryDashBoardPanel"

                                                        If Not el.Attributes Is Nothing AndAlso el.Attributes.Count > 0 Then

                                                            If el.Attributes(0).Name.Equals("name") Then
                                                                PanelElName = el.Attributes("name").Value
                                                            End If

                                                        End If

                                                    Case ELEMENT_LINKED_PARAMETER_NAME

                                                        If Not el.Attributes Is Nothing AndAlso el.Attributes.Count > 0 Then

                                                            If el.Attributes(0).Name.Equals("name") Then
                                                                ItemElName = el.Attributes("name").Value
                                                            End If

                                                        End If

                                                End Select

                                            Next

                                            ' A nested entry missing any of the three names, or
                                            ' naming a parameter GetParameter cannot find, is
                                            ' skipped without notice.
                                            If Not GroupElName.Equals(String.Empty) AndAlso Not PanelElName.Equals(String.Empty) AndAlso Not ItemElName.Equals(String.Empty) Then
                                                Dim secondqp As QueryParameter = GetParameter(GroupElName, PanelElName, ItemElName)
                                                If Not secondqp Is Nothing Then
                                                    LinkedParamList.Add(secondqp)
                                                End If
                                            End If

                                        End If

                                    Next

                                End If

                        End Select

                    Next


                    ' The same rule holds for the primary entry. For example, Group1/Panel1/@Year
                    ' resolves only while Group1 has a panel Panel1 with a parameter @Year.
                    If Not GroupElName0.Equals(String.Empty) AndAlso Not PanelElName0.Equals(String.Empty) AndAlso Not ItemElName0.Equals(String.Empty) Then

                        Dim firstqp As QueryParameter = GetParameter(GroupElName0, PanelElName0, ItemElName0)

                        If Not firstqp Is Nothing Then

                            ' The linked list is set on the object returned by Clone(Nothing), not
                            ' on the object GetParameter returned.
                            Dim tempqp As QueryParameter = firstqp.Clone(Nothing)

                            If Not tempqp Is Nothing Then

                                ' An empty nested list is not assigned, so the clone keeps
                                ' whatever LinkedParameters it came with.
                                If Not LinkedParamList Is Nothing AndAlso LinkedParamList.Count > 0 Then

                                    tempqp.LinkedParameters = LinkedParamList

                                End If

                                ' Entries are added in document order, so GetLinkedParameter finds
                                ' the first matching entry in file order.
                                mvarLinkedParameters.Add(tempqp)
                            End If

                        End If

                    End If

                End If


            Next

            Return mvarLinkedParameters

        End Get
    End Property

    '18.01.2011.
    Public Sub RemoveLinkedParameter(ByRef MyPanel As QueryDashBoardPanel, ByRef MyParamName As String)

        ' Removes one link, matched case-insensitively on the panel's group name, the panel name
        ' and MyParamName. First the first top-level entry that matches goes, then every nested
        ' entry that matches in the entries left. The document is then saved and the cache
        ' cleared. Any exception is caught and discarded.
        Try
            If mvarLinkedParametersItem Is Nothing Then Exit Sub
            If mvarLinkedParametersItem.ChildNodes Is Nothing Then Exit Sub
            If mvarLinkedParametersItem.ChildNodes.Count <= 0 Then Exit Sub

            ' Declared outside the loop so that, after Exit For, it still points at the matching
            ' entry. Removal waits until after the loop so that the ChildNodes being walked do not
            ' change.
            Dim el As XmlElement = Nothing

            Dim bFound As Boolean = False

            For Each el In mvarLinkedParametersItem.ChildNodes

                If el.Name = ELEMENT_LINKED_PARAMETER Then

                    If el.ChildNodes.Count > 0 Then

                        Dim elNameGroup As String = String.Empty
                        Dim elNamePanel As String = String.Empty
                        Dim elNameItem As String = String.Empty

                        For Each element As XmlElement In el.ChildNodes

                            Select Case element.Name

                                Case "QueryDashBoardGroup"

                                    If Not element.Attributes Is Nothing AndAlso element.Attributes.Count > 0 Then

                                        If element.Attributes(0).Name.Equals("name") Then
                                            elNameGroup = element.Attributes("name").Value
                                        End If

                                    End If

                                Case "QueryDashBoardPanel"

                                    If Not element.Attributes Is Nothing AndAlso element.Attributes.Count > 0 Then

                                        If element.Attributes(0).Name.Equals("name") Then
                                            elNamePanel = element.Attributes("name").Value
                                        End If

                                    End If

                                Case ELEMENT_LINKED_PARAMETER_NAME

                                    If Not element.Attributes Is Nothing AndAlso element.Attributes.Count > 0 Then

                                        If element.Attributes(0).Name.Equals("name") Then
                                            elNameItem = element.Attributes("name").Value
                                        End If

                                    End If

                            End Select

                        Next

                        If Not elNameGroup.Equals(String.Empty) AndAlso Not elNamePanel.Equals(String.Empty) AndAlso Not elNameItem.Equals(String.Empty) Then

                            ' For example, panel "panel1" in group "GROUP1" with MyParamName
                            ' "@year" matches an entry written as Group1/Panel1/@Year, because
                            ' both sides are upper-cased.
                            If elNameGroup.ToUpper.Equals(MyPanel.QueryDashBoardGroup.ItemName.ToUpper) AndAlso elNamePanel.ToUpper.Equals(MyPanel.ItemName.ToUpper) AndAlso elNameItem.ToUpper.Equals(MyParamName.ToUpper) Then
                                bFound = True
                                Exit For
                            End If

                        End If

                    End If

                End If

            Next

            ' Only the first matching top-level entry is removed. Later duplicates stay in place.
            If bFound Then
                If Not el Is Nothing Then mvarLinkedParametersItem.RemoveChild(el)
            End If

            bFound = False

            ' Matching nested entries are collected first and removed in a second pass, so no
            ' ChildNodes list changes while For Each walks it.
            Dim al As ArrayList = New ArrayList()

            For Each el0 As XmlElement In mvarLinkedParametersItem.ChildNodes

                If el0.Name = ELEMENT_LINKED_PARAMETER Then

                    If el0.ChildNodes.Count > 0 Then

                        For Each element As XmlElement In el0.ChildNodes

                            If element.Name = ELEMENT_LINKED_PARAMETERS Then

                                If element.ChildNodes.Count > 0 Then

                                    For Each b As XmlElement In element.ChildNodes

                                        If b.Name = ELEMENT_LINKED_PARAMETER Then

                                            If b.ChildNodes.Count > 0 Then

                                                Dim elNameGroup As String = String.Empty
                                                Dim elNamePanel As String = String.Empty
                                                Dim elNameItem As String = String.Empty

                                                For Each element0 As XmlElement In b.ChildNodes

                                                    Select Case element0.Name

                                                        Case "QueryDashBoardGroup"

                                                            If Not element0.Attributes Is Nothing AndAlso element0.Attributes.Count > 0 Then

                                                                If element0.Attributes(0).Name.Equals("name") Then
                                                                    elNameGroup = element0.Attributes("name").Value
                                                                End If

                                                            End If

                                                        Case "QueryDashBoardPanel"

                                                            If Not element0.Attributes Is Nothing AndAlso element0.Attributes.Count > 0 Then

                                                                If element0.Attributes(0).Name.Equals("name") Then
                                                                    elNamePanel = element0.Attributes("name").Value
                                                                End If

                                                            End If

                                                        Case ELEMENT_LINKED_PARAMETER_NAME

                                                            If Not element0.Attributes Is Nothing AndAlso element0.Attributes.Count > 0 Then

                                                                If element0.Attributes(0).Name.Equals("name") Then
                                                                    elNameItem = element0.Attributes("name").Value
                                                                End If

                                                            End If

                                                    End Select

                                                Next

                                                If Not elNameGroup.Equals(String.Empty) AndAlso Not elNamePanel.Equals(String.Empty) AndAlso Not elNameItem.Equals(String.Empty) Then

                                                    If elNameGroup.ToUpper.Equals(MyPanel.QueryDashBoardGroup.ItemName.ToUpper) AndAlso elNamePanel.ToUpper.Equals(MyPanel.ItemName.ToUpper) AndAlso elNameItem.ToUpper.Equals(MyParamName.ToUpper) Then
                                                        al.Add(b)
                                                    End If

                                                End If

                                            End If

                                        End If

                                    Next

                                End If

                            End If

                        Next

                    End If

                End If

            Next

            ' Each collected element is detached from its own parent, which is the nested
            ' LinkedParameters element of the entry that holds it.
            If al.Count > 0 Then

                Dim en As System.Collections.IEnumerator = al.GetEnumerator()

                Dim el0 As XmlElement = Nothing

                While en.MoveNext
                    el0 = Nothing
                    If en.Current.GetType() Is GetType(XmlElement) Then
                        el0 = CType(en.Current, XmlElement)
                        If Not el0.ParentNode Is Nothing Then
                            el0.ParentNode.RemoveChild(el0)
                        End If
                    End If
                End While

            End If

            ' The document is saved even when nothing matched. The cache is emptied but not
            ' rebuilt, so the next LinkedParameters read scans the XML again.
            SaveDocument()

            If Not mvarLinkedParameters Is Nothing Then mvarLinkedParameters.Clear()

        Catch ex As Exception

        End Try

    End Sub

    '27.11.2010.
    Public Sub PanelChanged(ByRef MyPanel As QueryDashBoardPanel)
        ' Removes links that point at a panel, matching only on group and panel name,
        ' case-insensitively, so the parameter name does not matter. The first matching top-level
        ' entry goes, along with every matching nested entry. The file is then saved and the cache
        ' cleared. Any exception is caught and discarded.
        Try
            If mvarLinkedParametersItem Is Nothing Then Exit Sub
            If mvarLinkedParametersItem.ChildNodes Is Nothing Then Exit Sub
            If mvarLinkedParametersItem.ChildNodes.Count <= 0 Then Exit Sub

            Dim el As XmlElement = Nothing

            Dim bFound As Boolean = False

            ' After Exit For, el still holds the matching entry. When no entry matches, bFound
            ' stays False, so the last entry walked is not removed.
            For Each el In mvarLinkedParametersItem.ChildNodes

                If el.Name = ELEMENT_LINKED_PARAMETER Then

                    If el.ChildNodes.Count > 0 Then

                        Dim elName0 As String = String.Empty
                        Dim pelName0 As String = String.Empty

                        For Each element As XmlElement In el.ChildNodes

                            Select Case element.Name

                                Case "QueryDashBoardGroup"

                                    If Not element.Attributes Is Nothing AndAlso element.Attributes.Count > 0 Then

                                        If element.Attributes(0).Name.Equals("name") Then
                                            elName0 = element.Attributes("name").Value
                                        End If

                                    End If

                                Case "QueryDashBoardPanel"

                                    If Not element.Attributes Is Nothing AndAlso element.Attributes.Count > 0 Then

                                        If element.Attributes(0).Name.Equals("name") Then
                                            pelName0 = element.Attributes("name").Value
                                        End If

                                    End If

                            End Select

                        Next

                        ' Both names must be present. An entry that names only a group, or only a
                        ' panel, never matches.
                        If Not elName0.Equals(String.Empty) AndAlso Not pelName0.Equals(String.Empty) Then

                            If elName0.ToUpper.Equals(MyPanel.QueryDashBoardGroup.ItemName.ToUpper) AndAlso pelName0.ToUpper.Equals(MyPanel.ItemName.ToUpper) Then
                                bFound = True
                                Exit For
                            End If

                        End If

                    End If

                End If

            Next

            If bFound Then
                If Not el Is Nothing Then mvarLinkedParametersItem.RemoveChild(el)
            End If

            bFound = False

            Dim al As ArrayList = New ArrayList()

            ' Same two-pass pattern as RemoveLinkedParameter: collect every nested entry for this
            ' group and panel, then detach them.
            For Each el0 As XmlElement In mvarLinkedParametersItem.ChildNodes

                If el0.Name = ELEMENT_LINKED_PARAMETER Then

                    If el0.ChildNodes.Count > 0 Then

                        For Each element As XmlElement In el0.ChildNodes

                            If element.Name = ELEMENT_LINKED_PARAMETERS Then

                                If element.ChildNodes.Count > 0 Then

                                    For Each b As XmlElement In element.ChildNodes

                                        If b.Name = ELEMENT_LINKED_PARAMETER Then

                                            If b.ChildNodes.Count > 0 Then

                                                Dim elName As String = String.Empty
                                                Dim pelName As String = String.Empty

                                                For Each element0 As XmlElement In b.ChildNodes

                                                    Select Case element0.Name

                                                        Case "QueryDashBoardGroup"

                                                            If Not element0.Attributes Is Nothing AndAlso element0.Attributes.Count > 0 Then

                                                                If element0.Attributes(0).Name.Equals("name") Then
                                                                    elName = element0.Attributes("name").Value
                                                                End If

                                                            End If

                                                        Case "QueryDashBoardPanel"

                                                            If Not element0.Attributes Is Nothing AndAlso element0.Attributes.Count > 0 Then

                                                                If element0.Attributes(0).Name.Equals("name") Then
                                                                    pelName = element0.Attributes("name").Value
                                                                End If

                                                            End If

                                                    End Select

                                                Next

                                                If Not elName.Equals(String.Empty) AndAlso Not pelName.Equals(String.Empty) Then

                                                    If elName.ToUpper.Equals(MyPanel.QueryDashBoardGroup.ItemName.ToUpper) AndAlso pelName.ToUpper.Equals(MyPanel.ItemName.ToUpper) Then
                                                        al.Add(b)
                                                    End If

                                                End If

                                            End If

                                        End If

                                    Next

                                End If

                            End If

                        Next

                    End If

                End If

            Next

            If al.Count > 0 Then

                Dim en As System.Collections.IEnumerator = al.GetEnumerator()

                Dim el0 As XmlElement = Nothing

                While en.MoveNext
                    el0 = Nothing
                    If en.Current.GetType() Is GetType(XmlElement) Then
                        el0 = CType(en.Current, XmlElement)
                        If Not el0.ParentNode Is Nothing Then
                            el0.ParentNode.RemoveChild(el0)
                        End If
                    End If
                End While

            End If

            ' The document is saved and the cache cleared whether or not anything was removed.
            SaveDocument()
            If Not mvarLinkedParameters Is Nothing Then mvarLinkedParameters.Clear()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Moves links from a panel's old name to its current ItemName within the panel's group,
    ''' matching case-insensitively against MyOldName. The first matching top-level entry and every
    ''' matching nested entry get the new name, and then the document is saved. Any exception is
    ''' caught and discarded.
    ''' </summary>
    Public Sub PanelChanged(ByRef MyPanel As QueryDashBoardPanel, ByVal MyOldName As String)

        Try

            If mvarLinkedParametersItem Is Nothing Then Exit Sub
            If mvarLinkedParametersItem.ChildNodes Is Nothing Then Exit Sub
            If mvarLinkedParametersItem.ChildNodes.Count <= 0 Then Exit Sub

            Dim bFound As Boolean = False

            Dim groupelement0 As XmlElement = Nothing
            Dim panelelement0 As XmlElement = Nothing
            Dim panelelement0rr As XmlElement = Nothing
            ' panelelement0rr is not reset for each entry the way panelelement0 is, but at the
            ' matching entry both point at the same panel element.
            Dim pelName0rr As String

            ' For example, after a panel in Group1 is renamed from "Panel2" to "Totals", an entry
            ' holding Group1 and Panel2 ends up holding Group1 and Totals.
            For Each el0 As XmlElement In mvarLinkedParametersItem.ChildNodes

                If el0.Name = ELEMENT_LINKED_PARAMETER Then

                    If el0.ChildNodes.Count > 0 Then

                        Dim elName0 As String = String.Empty
                        Dim pelName0 As String = String.Empty

                        groupelement0 = Nothing

                        panelelement0 = Nothing

                        For Each element As XmlElement In el0.ChildNodes

                            Select Case element.Name

                                Case "QueryDashBoardGroup"

                                    If Not element.Attributes Is Nothing AndAlso element.Attributes.Count > 0 Then

                                        If element.Attributes(0).Name.Equals("name") Then
                                            groupelement0 = element
                                            elName0 = element.Attributes("name").Value
                                        End If

                                    End If

                                Case "QueryDashBoardPanel"

                                    If Not element.Attributes Is Nothing AndAlso element.Attributes.Count > 0 Then

                                        If element.Attributes(0).Name.Equals("name") Then
                                            panelelement0 = element
                                            pelName0 = element.Attributes("name").Value
                                            panelelement0rr = element
                                            pelName0rr = element.Attributes("name").Value
                                        End If

                                    End If

                            End Select

                        Next

                        If Not elName0.Equals(String.Empty) AndAlso Not pelName0.Equals(String.Empty) Then

                            If elName0.ToUpper.Equals(MyPanel.QueryDashBoardGroup.ItemName.ToUpper) AndAlso pelName0.ToUpper.Equals(MyOldName.ToUpper) Then
                                bFound = True
                                Exit For
                            End If

                        End If

                    End If

                End If

            Next

            ' Attribute 0 is the name attribute, because the element was captured only when its
            ' first attribute was "name". The last write leaves Value equal to MyPanel.ItemName.
            If bFound Then
                If Not panelelement0rr Is Nothing Then
                    panelelement0rr.Attributes.Item(0).InnerXml = MyPanel.ItemName
                    panelelement0rr.Attributes.Item(0).Value = MyPanel.ItemName
                End If
            End If

            If bFound Then
                If Not panelelement0 Is Nothing Then
                    panelelement0.Attributes.Item(0).InnerXml = MyPanel.ItemName
                    panelelement0.Attributes.Item(0).Value = MyPanel.ItemName
                End If
            End If

            bFound = False

            Dim al As ArrayList = New ArrayList()

            ' Second pass: every nested entry whose group matches and whose panel has the old name
            ' is collected through its panel element.
            For Each el0 As XmlElement In mvarLinkedParametersItem.ChildNodes

                If el0.Name = ELEMENT_LINKED_PARAMETER Then

                    If el0.ChildNodes.Count > 0 Then

                        For Each element As XmlElement In el0.ChildNodes

                            If element.Name = ELEMENT_LINKED_PARAMETERS Then

                                If element.ChildNodes.Count > 0 Then

                                    For Each b As XmlElement In element.ChildNodes

                                        If b.Name = ELEMENT_LINKED_PARAMETER Then

                                            If b.ChildNodes.Count > 0 Then

                                                Dim elName As String = String.Empty
                                                Dim pelName As String = String.Empty

                                                Dim pelem As XmlElement = Nothing

                                                For Each element0 As XmlElement In b.ChildNodes

                                                    Select Case element0.Name

                                                        Case "QueryDashBoardGroup"

                                                            If Not element0.Attributes Is Nothing AndAlso element0.Attributes.Count > 0 Then

                                                                If element0.Attributes(0).Name.Equals("name") Then
                                                                    elName = element0.Attributes("name").Value
                                                                End If

                                                            End If

                                                        Case "QueryDashBoardPanel"

                                                            If Not element0.Attributes Is Nothing AndAlso element0.Attributes.Count > 0 Then

                                                                If element0.Attributes(0).Name.Equals("name") Then
                                                                    pelem = element0
                                                                    pelName = element0.Attributes("name").Value
                                                                End If

                                                            End If

                                                    End Select

                                                Next

                                                If Not elName.Equals(String.Empty) AndAlso Not pelName.Equals(String.Empty) Then

                                                    ' Only the panel element is collected, so just its
                                                    ' name attribute changes below. The group and
                                                    ' parameter children stay as they are.
                                                    If elName.ToUpper.Equals(MyPanel.QueryDashBoardGroup.ItemName.ToUpper) AndAlso pelName.ToUpper.Equals(MyOldName.ToUpper) Then
                                                        If Not pelem Is Nothing Then al.Add(pelem)
                                                    End If

                                                End If

                                            End If

                                        End If

                                    Next

                                End If

                            End If

                        Next

                    End If

                End If

            Next

            If al.Count > 0 Then

                Dim en As System.Collections.IEnumerator = al.GetEnumerator()

                Dim el0 As XmlElement = Nothing

                While en.MoveNext
                    el0 = Nothing
                    If en.Current.GetType() Is GetType(XmlElement) Then
                        el0 = CType(en.Current, XmlElement)
                        If Not el0 Is Nothing Then
                            ' Attribute 0 is "name", by the same first-attribute rule used when
                            ' the element was collected.
                            el0.Attributes(0).Value = MyPanel.ItemName
                        End If
                    End If
                End While

            End If


            ' The cache is not touched here. RenameQueryDocumentPanel calls this method right
            ' after saving the panel's new name.
            SaveDocument()

        Catch ex As Exception

        End Try

    End Sub

    '27.11.2010.
    Public Sub GroupChanged(ByRef MyGroup As QueryDashBoardGroup, ByVal MyOldName As String)
        ' Moves links from a group's old name to MyGroup.ItemName, comparing case-insensitively.
        ' Only the first top-level entry with the old group name is renamed, while every nested
        ' entry with that name is renamed. The document is then saved, and any exception is caught
        ' and discarded.
        Try
            If mvarLinkedParametersItem Is Nothing Then Exit Sub
            If mvarLinkedParametersItem.ChildNodes Is Nothing Then Exit Sub
            If mvarLinkedParametersItem.ChildNodes.Count <= 0 Then Exit Sub

            Dim bFound As Boolean = False

            ' Like the panel variant, groupelement0 keeps the group element of the matching entry,
            ' because the loop exits right after the match.
            Dim groupelement0 As XmlElement = Nothing
            Dim groupelement As XmlElement = Nothing

            For Each el0 As XmlElement In mvarLinkedParametersItem.ChildNodes

                If el0.Name = ELEMENT_LINKED_PARAMETER Then

                    If el0.ChildNodes.Count > 0 Then

                        Dim elName0 As String = String.Empty

                        groupelement0 = Nothing

                        For Each element As XmlElement In el0.ChildNodes

                            Select Case element.Name

                                Case "QueryDashBoardGroup"

                                    If Not element.Attributes Is Nothing AndAlso element.Attributes.Count > 0 Then

                                        If element.Attributes(0).Name.Equals("name") Then
                                            groupelement0 = element
                                            elName0 = element.Attributes("name").Value
                                        End If

                                    End If

                            End Select

                        Next

                        ' Only the group child is read, so an entry matches on its group name
                        ' alone. For example, old name "Group1" matches "GROUP1" in any panel or
                        ' parameter entry.
                        If Not elName0.Equals(String.Empty) Then

                            If elName0.ToUpper.Equals(MyOldName.ToUpper) Then
                                bFound = True
                                Exit For
                            End If

                        End If

                    End If

                End If

            Next

            ' Writes the new name into attribute 0, which is "name" by the first-attribute rule.
            If bFound Then
                If Not groupelement0 Is Nothing Then
                    groupelement0.Attributes(0).Value = MyGroup.ItemName
                End If
            End If

            bFound = False

            Dim al As ArrayList = New ArrayList()

            ' Second pass over nested lists. Group elements are collected first and renamed
            ' afterwards.
            For Each el0 As XmlElement In mvarLinkedParametersItem.ChildNodes

                If el0.Name = ELEMENT_LINKED_PARAMETER Then

                    If el0.ChildNodes.Count > 0 Then

                        For Each element As XmlElement In el0.ChildNodes

                            If element.Name = ELEMENT_LINKED_PARAMETERS Then

                                If element.ChildNodes.Count > 0 Then

                                    For Each b As XmlElement In element.ChildNodes

                                        If b.Name = ELEMENT_LINKED_PARAMETER Then

                                            If b.ChildNodes.Count > 0 Then

                                                Dim elName As String = String.Empty

                                                groupelement = Nothing

                                                For Each element0 As XmlElement In b.ChildNodes

                                                    Select Case element0.Name

                                                        Case "QueryDashBoardGroup"

                                                            If Not element0.Attributes Is Nothing AndAlso element0.Attributes.Count > 0 Then

                                                                If element0.Attributes(0).Name.Equals("name") Then
                                                                    groupelement = element0
                                                                    elName = element0.Attributes("name").Value
                                                                End If

                                                            End If

                                                    End Select

                                                Next

                                                If Not elName.Equals(String.Empty) Then

                                                    If elName.ToUpper.Equals(MyOldName.ToUpper) Then
                                                        If Not groupelement Is Nothing Then al.Add(groupelement)
                                                    End If

                                                End If

                                            End If

                                        End If

                                    Next

                                End If

                            End If

                        Next

                    End If

                End If

            Next

            ' Only attribute values change here and no nodes are removed, so the collected
            ' elements stay valid through the loop.
            If al.Count > 0 Then

                Dim en As System.Collections.IEnumerator = al.GetEnumerator()
                Dim el0 As XmlElement = Nothing

                While en.MoveNext
                    el0 = Nothing
                    If en.Current.GetType() Is GetType(XmlElement) Then
                        el0 = CType(en.Current, XmlElement)
                        If Not el0 Is Nothing Then
                            el0.Attributes(0).Value = MyGroup.ItemName
                        End If
                    End If
                End While

            End If

            ' The cache is not cleared here. It still holds parameter objects, and their own group
            ' names are already up to date.
            SaveDocument()

        Catch ex As Exception

        End Try

    End Sub

    '24.11.2010.
    Public Sub RemoveLinkedParameters()
        ' Empties the section and the cache. A missing section is left missing, and the save below
        ' runs in every case, even after a swallowed exception.
        Try

            If Not mvarLinkedParametersItem Is Nothing Then
                If Not mvarLinkedParametersItem.ChildNodes Is Nothing AndAlso mvarLinkedParametersItem.ChildNodes.Count > 0 Then
                    ' RemoveAll on an element drops its attributes as well as its children. The
                    ' writer in this class gives the section no attributes.
                    mvarLinkedParametersItem.RemoveAll()
                End If
                If Not mvarLinkedParameters Is Nothing Then
                    mvarLinkedParameters.Clear()
                End If
            End If

        Catch ex As Exception

        End Try
        ' Runs after the Try block, so a failure to save still propagates to the caller.
        SaveDocument()
    End Sub

    '24.11.2010.
    Public Sub AddLinkedParameters(ByVal MyList As ArrayList)
        ' Replaces the whole section with entries built from MyList. Each parameter whose Parent
        ' is a panel becomes a LinkedParameter holding group, panel and MdxParameterName children.
        ' Its own LinkedParameters become nested entries under one LinkedParameters child. Any
        ' exception ends the rebuild without a save.
        Try
            If QueryDocument Is Nothing Then Exit Sub

            'Snimi linked parameters
            If mvarLinkedParametersItem Is Nothing Then
                ' The section is created on first use. After the QueryDocument check above,
                ' mvarQueryDocument and the property refer to the same document.
                mvarLinkedParametersItem = mvarQueryDocument.CreateElement(ELEMENT_LINKED_PARAMETERS)
                mvarItemRoot.AppendChild(mvarLinkedParametersItem)
            End If

            If Not mvarLinkedParametersItem.ChildNodes Is Nothing AndAlso mvarLinkedParametersItem.ChildNodes.Count > 0 Then
                ' Old entries are always dropped first, so the list passed in replaces the section
                ' and is not merged with it.
                mvarLinkedParametersItem.RemoveAll()
            End If

            If Not mvarLinkedParameters Is Nothing Then mvarLinkedParameters.Clear()
            ' An empty or Nothing list returns here, after the section and cache were cleared but
            ' before SaveDocument, so the file keeps its old entries until some later save.
            If MyList Is Nothing Then Exit Sub
            If MyList.Count <= 0 Then Exit Sub

            'Individua primary parameters 
            'Individua secondary paremeters
            Dim en As System.Collections.IEnumerator = MyList.GetEnumerator()
            While en.MoveNext

                ' The exact type is compared, so objects of types derived from QueryParameter are
                ' skipped.
                If en.Current.GetType() Is GetType(QueryParameter) Then

                    Dim qp As QueryParameter = CType(en.Current, QueryParameter)

                    Dim qplp As QueryDashBoardPanel

                    If Not qp.Parent Is Nothing Then
                        ' A Parent that is not a QueryDashBoardPanel makes CType throw. The catch
                        ' below then ends the whole rebuild partway, without saving.
                        qplp = CType(qp.Parent, QueryDashBoardPanel)
                    Else
                        qplp = Nothing
                    End If

                    Dim temp As XmlElement

                    ' A parameter with no parent panel gives no entry, because the group and panel
                    ' names come from that panel.
                    If Not qplp Is Nothing Then
                        Dim elem0 As XmlElement = QueryDocument.CreateElement(ELEMENT_LINKED_PARAMETER)

                        temp = QueryDocument.CreateElement("QueryDashBoardGroup")
                        temp.SetAttribute("name", qplp.QueryDashBoardGroup.ItemName)
                        elem0.AppendChild(temp)

                        temp = QueryDocument.CreateElement("QueryDashBoardPanel")
                        temp.SetAttribute("name", qplp.ItemName)
                        elem0.AppendChild(temp)

                        temp = QueryDocument.CreateElement(ELEMENT_LINKED_PARAMETER_NAME)
                        temp.SetAttribute("name", qp.MdxParameterName)
                        elem0.AppendChild(temp)

                        ' qp.LinkedParameters has to be a list here. An empty one gives an entry
                        ' with no nested section.
                        If qp.LinkedParameters.Count > 0 Then

                            Dim ens As System.Collections.IEnumerator = qp.LinkedParameters.GetEnumerator()

                            ' One nested container is created for each primary entry and filled
                            ' with one LinkedParameter for each secondary parameter that has a
                            ' parent panel.
                            Dim elps As XmlElement = QueryDocument.CreateElement(ELEMENT_LINKED_PARAMETERS)

                            While ens.MoveNext

                                If ens.Current.GetType() Is GetType(QueryParameter) Then

                                    Dim lqp As QueryParameter = CType(ens.Current, QueryParameter)

                                    Dim lqpp As QueryDashBoardPanel

                                    If Not lqp.Parent Is Nothing Then
                                        lqpp = CType(lqp.Parent, QueryDashBoardPanel)
                                    Else
                                        lqpp = Nothing
                                    End If

                                    If Not lqpp Is Nothing Then

                                        Dim elem01 As XmlElement = QueryDocument.CreateElement(ELEMENT_LINKED_PARAMETER)

                                        temp = QueryDocument.CreateElement("QueryDashBoardGroup")
                                        temp.SetAttribute("name", lqpp.QueryDashBoardGroup.ItemName)
                                        elem01.AppendChild(temp)

                                        temp = QueryDocument.CreateElement("QueryDashBoardPanel")
                                        temp.SetAttribute("name", lqpp.ItemName)
                                        elem01.AppendChild(temp)

                                        temp = QueryDocument.CreateElement(ELEMENT_LINKED_PARAMETER_NAME)
                                        temp.SetAttribute("name", lqp.MdxParameterName)
                                        elem01.AppendChild(temp)

                                        elps.AppendChild(elem01)

                                        ' This runs once for each nested entry. Appending a node
                                        ' that already belongs to elem0 moves it to the end, so
                                        ' elem0 still has a single nested container.
                                        elem0.AppendChild(elps)
                                    End If

                                End If

                            End While

                        End If

                        ' For example, @Year on Group1/Panel1 linked to @Year on Group1/Panel2 is
                        ' written as one entry: group Group1, panel Panel1, name @Year, plus a
                        ' nested list holding Group1, Panel2, @Year.
                        mvarLinkedParametersItem.AppendChild(elem0)

                    End If

                End If

            End While

            ' Only a non-empty list reaches this save.
            SaveDocument()

        Catch ex As Exception

        End Try
    End Sub

    '24.11.2010.
    Public Function GetLinkedParameter(ByVal MyGroupName As String, ByVal MyPanelName As String, ByVal MyParameterName As String) As QueryParameter

        ' Reading the property builds the cache when needed. The loop below then walks the same
        ' list through the field.
        If LinkedParameters Is Nothing Then Return Nothing
        If LinkedParameters.Count <= 0 Then Return Nothing

        Dim IsFound As Boolean = False

        ' Looks up a cached primary parameter by its parent panel's group name, the panel's name
        ' and MdxParameterName, all compared case-insensitively. It returns the first match, or
        ' Nothing.
        Dim en As System.Collections.IEnumerator = mvarLinkedParameters.GetEnumerator()

        Dim qplp As QueryDashBoardPanel = Nothing

        While en.MoveNext
            If en.Current.GetType() Is GetType(QueryParameter) Then
                Dim qp As QueryParameter = CType(en.Current, QueryParameter)
                ' qplp is declared outside the loop, so a parameter with no Parent is checked
                ' against the panel of the parameter before it.
                If Not qp.Parent Is Nothing Then
                    qplp = CType(qp.Parent, QueryDashBoardPanel)
                End If
                If Not qplp Is Nothing Then
                    ' For example, "group1", "PANEL1" and "@year" find the cached clone of @Year
                    ' on Group1/Panel1.
                    If qplp.QueryDashBoardGroup.ItemName.ToUpper.Equals(MyGroupName.ToUpper) AndAlso qplp.ItemName.ToUpper.Equals(MyPanelName.ToUpper) AndAlso qp.MdxParameterName.ToUpper.Equals(MyParameterName.ToUpper) Then
                        IsFound = True
                        Exit While
                    End If
                End If
            End If
        End While

        If Not IsFound Then Return Nothing
        ' After Exit While the enumerator still stands on the matching item, so Current is the
        ' parameter found.
        Return CType(en.Current, QueryParameter)

    End Function

    '26.11.2010.
    Public Function GetParameter(ByVal MyGroupName As String, ByVal MyPanelName As String, ByVal MyParameterName As String) As QueryParameter

        ' Walks from group to panel to parameter using the collections' name lookups. An empty
        ' collection, a missing item or any exception at any level returns Nothing.
        Try

            If Me.QueryDashBoardGroups Is Nothing Then Return Nothing
            If Me.QueryDashBoardGroups.Count <= 0 Then Return Nothing

            ' Going through the QueryDashBoardGroups property means groups are loaded from the XML
            ' first, if they are not loaded yet.
            Dim group As QueryDashBoardGroup = Me.QueryDashBoardGroups.Item(MyGroupName)

            If group Is Nothing Then Return Nothing

            If group.QueryDashBoardPanels Is Nothing Then Return Nothing
            If group.QueryDashBoardPanels.Count <= 0 Then Return Nothing

            Dim panel As QueryDashBoardPanel = group.QueryDashBoardPanels.Item(MyPanelName)

            If panel Is Nothing Then Return Nothing

            If panel.QueryParameters Is Nothing Then Return Nothing
            If panel.QueryParameters.Count <= 0 Then Return Nothing

            Dim param As QueryParameter = panel.QueryParameters.Item(MyParameterName)

            If param Is Nothing Then Return Nothing

            Return param

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public ReadOnly Property QueryDashBoardGroups() As QueryDashBoardGroups
        Get

            ' Loads lazily only while the collection is empty. A dashboard with no valid groups
            ' scans the XML again on every read.
            If Me.mvarQueryDashBoardGroups.Count = 0 Then

                If mvarQueryDashBoardGroups Is Nothing Then mvarQueryDashBoardGroups = New QueryDashBoardGroups(Me)
                If mvarItemQueryDashBoardGroups Is Nothing Then Return mvarQueryDashBoardGroups
                If mvarItemQueryDashBoardGroups.ChildNodes Is Nothing Then Return mvarQueryDashBoardGroups
                If mvarItemQueryDashBoardGroups.ChildNodes.Count <= 0 Then Return mvarQueryDashBoardGroups

                ' Only direct children named QueryDashBoardGroup are used, and each becomes a
                ' group object built from its element.
                For Each el As XmlElement In mvarItemQueryDashBoardGroups.ChildNodes
                    If el.Name = "QueryDashBoardGroup" Then

                        Dim ldg As New QueryDashBoardGroup(Me, el)

                        ' Groups whose object reports IsValidDocument False are left out of the
                        ' collection, although their elements stay in the XML.
                        If ldg.IsValidDocument Then
                            mvarQueryDashBoardGroups.Add(ldg)
                        End If

                    End If

                Next

            End If

            Return mvarQueryDashBoardGroups

        End Get
    End Property
    '23.12.2010 - Kreira XML dokument
    Public Overridable Property QueryDocument() As CubePlayerXmlDocument
        Get
            ' Builds an in-memory document only when there is none. Nothing is written to disk
            ' here.
            If mvarQueryDocument Is Nothing Then
                mvarQueryDocument = New CubePlayerXmlDocument

                ' The root gets name, location, Direction and description in that order.
                ' InitialiseDocument expects that order, and Direction is written through
                ' DeclaredName.
                Dim xmld As XmlDeclaration = mvarQueryDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
                Dim xme As XmlElement = mvarQueryDocument.CreateElement("QueryDashBoard")

                xme.SetAttribute("name", ItemName)
                xme.SetAttribute("location", ItemLocation)
                xme.SetAttribute("Direction", DeclaredName(Direction))
                xme.SetAttribute("description", "")

                Dim xmlRoot As XmlNode = mvarQueryDocument
                xmlRoot.AppendChild(xme)
                ' The root is appended first and the declaration then inserted in front of it, so
                ' the declaration ends up as the document's first node.
                xmlRoot.InsertBefore(xmld, xme)
            End If
            Return mvarQueryDocument
        End Get
        Set(ByVal Value As CubePlayerXmlDocument)
            Me.mvarQueryDocument = Value
        End Set
    End Property

    Public Property Direction() As QueryDocumentDirection
        Get

            Return mvarDirection

        End Get
        Set(ByVal Value As QueryDocumentDirection)

            mvarDirection = Value

        End Set
    End Property

    Public ReadOnly Property Client() As Client
        Get
            ' The same field is returned either way, Nothing included.
            If mvarClient Is Nothing Then
                Return Nothing
            Else
                Return mvarClient
            End If
        End Get
    End Property

    '15.07.2010.
    '05.08.2010.
    Public Overrides ReadOnly Property LongTooltip() As String
        Get

            ' Built once and kept in mvarLongTooltip. When the document or groups are missing the
            ' text stays empty, so it is built again on the next read. Any exception is caught and
            ' discarded.
            Try

                If mvarLongTooltip = "" Then

                    Dim vartmpCount As Integer = 0

                    'Groups 
                    If QueryDocument Is Nothing Then Return mvarLongTooltip
                    ' Reads the field, not the QueryDashBoardGroups property, so building a
                    ' tooltip never triggers group loading.
                    If mvarQueryDashBoardGroups Is Nothing Then Return mvarLongTooltip
                    If mvarQueryDashBoardGroups.Count <= 0 Then Return mvarLongTooltip

                    ' For example, two groups with 3 and 1 panels give "Groups : 2", then "Panels
                    ' : 4", then "Type : Registered", one per line, with no line break after the
                    ' type.
                    mvarLongTooltip &= "Groups : " & mvarQueryDashBoardGroups.Count & vbNewLine

                    For Each lg As QueryDashBoardGroup In mvarQueryDashBoardGroups
                        If Not lg.QueryDashBoardPanels Is Nothing Then
                            If lg.QueryDashBoardPanels.Count > 0 Then
                                vartmpCount += lg.QueryDashBoardPanels.Count
                            End If
                        End If
                    Next

                    If vartmpCount > 0 Then
                        mvarLongTooltip &= "Panels : " & vartmpCount.ToString & vbNewLine
                    End If

                    ' A Type value outside these three cases adds no type line.
                    Select Case Type
                        Case DashBoardType.Existing
                            mvarLongTooltip &= "Type : " & DashBoardType.Existing.ToString()
                        Case DashBoardType.Registered
                            mvarLongTooltip &= "Type : " & DashBoardType.Registered.ToString()
                        Case DashBoardType.Repository
                            mvarLongTooltip &= "Type : " & DashBoardType.Repository.ToString()
                    End Select

                End If
            Catch ex As Exception
            End Try

            Return mvarLongTooltip

        End Get
    End Property

    'ShortTooltip - 26.11.2010.
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get

            ' Built once and kept in mvarShortTooltip. An empty string makes it build again on the
            ' next read.
            If mvarShortTooltip = "" Then

                Dim vartmpCount As Integer = 0

                'Groups 
                If QueryDocument Is Nothing Then Return mvarShortTooltip
                ' Reads the field directly, like LongTooltip, so no group loading happens here.
                If mvarQueryDashBoardGroups Is Nothing Then Return mvarShortTooltip
                If mvarQueryDashBoardGroups.Count <= 0 Then Return mvarShortTooltip

                For Each lg As QueryDashBoardGroup In mvarQueryDashBoardGroups
                    If Not lg.QueryDashBoardPanels Is Nothing AndAlso lg.QueryDashBoardPanels.Count > 0 Then
                        vartmpCount += lg.QueryDashBoardPanels.Count
                    End If
                Next

                If vartmpCount > 0 Then
                    ' The text is still empty at this point on a first build, so no line break
                    ' comes before the panels line.
                    If mvarShortTooltip <> "" Then mvarShortTooltip &= vbNewLine
                    mvarShortTooltip &= " Panels         : " & vartmpCount.ToString
                End If

                ' The closing line break is added even when no group has panels. The text is then
                ' a single line break, which is not empty, so it is kept and not rebuilt.
                mvarShortTooltip &= vbNewLine

            End If

            Return mvarShortTooltip

        End Get
    End Property

    '09.03.2010
    Public Property IsTempDashBoard() As Boolean
        Get
            Return mvarIsTempDashBoard
        End Get
        Set(ByVal Value As Boolean)
            mvarIsTempDashBoard = Value
        End Set
    End Property

    '21.11.2010.
    'Nije mogla Item Root da se isnicijalizuje, jer se nikad ne poziva InitializeDocument 
    <System.ComponentModel.Browsable(False)> _
    Public Property ItemRoot() As XmlElement
        Get
            Return mvarItemRoot
        End Get
        Set(ByVal Value As XmlElement)
            ' Setting the root reloads the file from mvarItemFile through InitialiseDocument. On
            ' success mvarItemRoot ends up as the reloaded document's root, not the element that
            ' was assigned.
            mvarItemRoot = Value
            InitialiseDocument()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property Type() As DashBoardType
        Get
            Return mvarType
        End Get
        Set(ByVal Value As DashBoardType)
            mvarType = Value
        End Set
    End Property

    Public ReadOnly Property PartOfDynamicDocument() As Boolean
        Get
            Return mvarPartOfDynamicDocument
        End Get
    End Property

    ''' <summary>
    ''' Stored and returned unchanged. This class does not read it anywhere else.
    ''' </summary>
    Friend Property SolutionQueryElement() As XmlElement
        Get

            Return mvarSolutionQueryElement

        End Get
        Set(ByVal Value As XmlElement)

            mvarSolutionQueryElement = Value

        End Set
    End Property

    ''' <summary>
    ''' Makes sure a single element named elementName exists. If one exists anywhere in the document
    ''' and memberVar is given, memberVar's inner XML is copied into it and nothing is appended.
    ''' Otherwise a new element is filled from memberVar, from a CDATA section, or from an
    ''' attribute, and appended to rootElement.
    ''' </summary>
    Protected Function CreateDocElement(ByVal document As CubePlayerXmlDocument, ByVal rootElement As XmlElement, ByVal memberVar As XmlElement, ByVal elementName As String, ByVal elementValue As String, Optional ByVal attributeName As String = Nothing, Optional ByVal cdata As String = Nothing) As CubePlayerXmlDocument
        Dim objElement As XmlElement = Nothing

        ' GetElementsByTagName searches all descendants, so the first element with this name
        ' anywhere in the document counts, not just a child of rootElement.
        objElement = CType(document.GetElementsByTagName(elementName).Item(0), XmlElement)
        If Not objElement Is Nothing Then
            If Not memberVar Is Nothing Then
                ' Inner XML is copied only when it differs, so an element that is already in step
                ' is left as it is.
                If objElement.InnerXml <> memberVar.InnerXml Then
                    objElement.InnerXml = memberVar.InnerXml
                End If
                Return document
            End If
        End If

        objElement = document.CreateElement(elementName)
        Dim cdataSection As XmlCDataSection = Nothing

        ' memberVar's content takes priority over cdata and elementValue when it has any inner
        ' XML.
        If Not memberVar Is Nothing AndAlso Not String.IsNullOrEmpty(memberVar.InnerXml) Then
            objElement.InnerXml = memberVar.InnerXml
        Else
            ' With no cdata, the value goes into a "value" attribute by default. For example,
            ' BuildXmlDocument's call with "Comments" and "" appends <Comments value="" /> when
            ' the document has no Comments element.
            If cdata Is Nothing Then
                If Not elementValue Is Nothing Then
                    If attributeName Is Nothing Then
                        objElement.SetAttribute("value", elementValue)
                    Else
                        objElement.SetAttribute(attributeName, elementValue)
                    End If
                End If
            Else
                cdataSection = document.CreateCDataSection(cdata)
                objElement.AppendChild(cdataSection)
            End If
            ' memberVar is passed ByVal, so this assignment does not change the caller's field.
            memberVar = objElement
        End If
        ' This is reached when no element exists, and also when one exists but memberVar is
        ' Nothing. Either way a new element is appended.
        rootElement.AppendChild(objElement)
        Return document
    End Function
    ''' <summary>
    ''' Writes the in-memory groups into a document, by default QueryDocument and its root, and
    ''' returns it. Groups and panels are matched to existing elements by name and created when
    ''' absent. Each panel then builds its own sub-elements. A LinkedParameters element is ensured,
    ''' and the document is marked valid.
    ''' </summary>
    Public Function BuildXmlDocument(Optional ByVal root As XmlElement = Nothing, Optional ByVal doc As CubePlayerXmlDocument = Nothing) As CubePlayerXmlDocument
        Dim elementChilds As XmlElement = Nothing
        Dim myDoc As CubePlayerXmlDocument
        Dim xmlRoot As XmlElement
        ' With no arguments the live QueryDocument is changed in place. Save(path) and the Init
        ' loader both rely on that.
        If doc Is Nothing Then myDoc = QueryDocument Else myDoc = doc
        If root Is Nothing Then xmlRoot = myDoc.DocumentElement Else xmlRoot = root
        ' The root used for building becomes the cached root, so later edits such as
        ' RegisterQueryDocumentGroup append to the same element.
        mvarItemRoot = xmlRoot
        ' The location attribute is always cleared in the built document. The location stays only
        ' in mvarItemLocation.
        xmlRoot.SetAttribute("location", "")
        myDoc = CreateDocElement(myDoc, xmlRoot, mvarItemComments, "Comments", "")

        ' The first QueryDashBoardGroups element anywhere in the document is reused. One is
        ' appended to the root only when the document has none.
        Dim elements As XmlElement = CType(myDoc.GetElementsByTagName("QueryDashBoardGroups").Item(0), XmlElement)
        If elements Is Nothing Then
            elements = myDoc.CreateElement("QueryDashBoardGroups")
            xmlRoot.AppendChild(elements)
        End If
        ' i counts only groups that have panels, and c counts all panels within a group. Both are
        ' used to make fallback names.
        Dim i As Integer = 0
        Dim c As Integer = 0
        For Each qdg As QueryDashBoardGroup In mvarQueryDashBoardGroups
            If Not qdg.QueryDashBoardPanels Is Nothing AndAlso qdg.QueryDashBoardPanels.Count > 0 Then
                i += 1
                Dim groupname As String = qdg.ItemName
                ' A group without a name is written as "Group" plus its position among groups with
                ' panels. For example, groups A (2 panels), B (no panels) and an unnamed one (1
                ' panel) give the third one "Group2".
                If String.IsNullOrEmpty(groupname) Then
                    groupname = "Group" + i.ToString
                End If
                Dim objGroup As XmlElement = Nothing
                For Each el As XmlElement In elements.ChildNodes
                    ' Group elements are matched by exact, case-sensitive name. A renamed group
                    ' therefore gets a new element, and the element under its old name is left in
                    ' place.
                    If el.GetAttribute("name") = groupname Then
                        objGroup = el
                        Exit For
                    End If
                Next
                If objGroup Is Nothing Then
                    objGroup = myDoc.CreateElement("QueryDashBoardGroup")
                    objGroup.SetAttribute("name", groupname)
                    elements.AppendChild(objGroup)
                End If

                ' Lag is written on every build, both for new group elements and for ones already
                ' there.
                objGroup.SetAttribute("Lag", qdg.Lag.ToString)
                elementChilds = CType(objGroup.GetElementsByTagName("QueryDashBoardPanels").Item(0), XmlElement)
                If elementChilds Is Nothing Then
                    elementChilds = myDoc.CreateElement("QueryDashBoardPanels")
                    objGroup.AppendChild(elementChilds)
                End If
                ' c restarts for each group, so the fallback panel names in each group begin at
                ' "Panel1".
                c = 0
                For Each p As QueryDashBoardPanel In qdg.QueryDashBoardPanels
                    c += 1

                    Dim panelname As String = p.ItemName
                    ' A panel without a name is written as "Panel" plus its position in its group.
                    ' For example, the second panel, when unnamed, becomes "Panel2".
                    If String.IsNullOrEmpty(panelname) Then
                        panelname = "Panel" + c.ToString
                    End If
                    Dim objPanel As XmlElement = Nothing
                    For Each el As XmlElement In elementChilds.ChildNodes
                        ' The lookup uses panelname, the same name written below.
                        If el.GetAttribute("name") = panelname Then
                            objPanel = el
                            Exit For
                        End If
                    Next
                    If objPanel Is Nothing Then
                        objPanel = myDoc.CreateElement("QueryDashBoardPanel")
                        elementChilds.AppendChild(objPanel)
                    End If
                    ' Name, description and Lag are written again each time, so description always
                    ' ends up empty.
                    objPanel.SetAttribute("name", panelname)
                    objPanel.SetAttribute("description", "")
                    objPanel.SetAttribute("Lag", p.Lag.ToString)
                    ' The panel builders run in a fixed order, and each returns the document it
                    ' changed.
                    myDoc = p.BuildAdditionalSettings(myDoc, objPanel)
                    myDoc = p.BuildQueryData(myDoc, objPanel, True, True)
                    myDoc = p.BuildTableStyles(myDoc, objPanel)
                    myDoc = p.BuildGraphSettings(myDoc, objPanel)
                    myDoc = p.BuildQueryStyles(myDoc, objPanel)
                    myDoc = p.BuildCPGraph2DSetting(myDoc, objPanel)
                Next
            End If
        Next

        ' The absolute path "/<root name>/LinkedParameters" finds the section only when it is a
        ' direct child of the document element.
        Dim xpath As String = "/" + xmlRoot.Name + "/LinkedParameters"
        Dim xns As XmlNodeList = xmlRoot.SelectNodes(xpath)
        If xns.Count > 0 Then
            mvarLinkedParametersItem = CType(xns(0), XmlElement)
        End If
        ' An element found earlier, for example by InitialiseDocument, is kept. A new one is
        ' appended only when neither the field nor the document has one.
        If mvarLinkedParametersItem Is Nothing Then
            mvarLinkedParametersItem = myDoc.CreateElement(ELEMENT_LINKED_PARAMETERS)
            xmlRoot.AppendChild(mvarLinkedParametersItem)
        End If

        ' Set without any check of what the panel builders produced.
        mvarIsValidDocument = True
        Return myDoc

    End Function
    ''' <summary>
    ''' Reads the root's attributes and the groups into a new collection, and caches the Comments
    ''' and LinkedParameters elements. The document must have a root element.
    ''' </summary>
    Private Sub ParseDocument(ByVal document As CubePlayerXmlDocument)
        Dim xmlRoot As XmlElement = document.DocumentElement
        Dim qdgNode As XmlElement = Nothing
        Dim ndgLinkedParameters As XmlElement = Nothing
        Dim elComments As XmlElement = Nothing

        ' GetAttribute returns "" for a missing attribute, so name, location and description
        ' become empty instead of Nothing.
        ItemName = xmlRoot.GetAttribute("name")
        ItemLocation = xmlRoot.GetAttribute("location")
        Dim directionValue As String = xmlRoot.GetAttribute("Direction")
        ' Enum.Parse is case-sensitive and throws on "" or on an unknown name, so the root needs a
        ' valid Direction attribute, for example "Vertical". InitialiseDocument instead falls back
        ' to Horizontal.
        Me.Direction = CType([Enum].Parse(GetType(QueryDocumentDirection), directionValue), QueryDocumentDirection)
        ItemDescription = xmlRoot.GetAttribute("description")
        ' The first Comments element anywhere in the document is used.
        mvarItemComments = CType(xmlRoot.GetElementsByTagName("Comments").Item(0), XmlElement)
        ' When the document has no QueryDashBoardGroups element qdgNode stays Nothing and no
        ' groups are loaded.
        qdgNode = CType(xmlRoot.GetElementsByTagName("QueryDashBoardGroups").Item(0), XmlElement)

        ' A new collection replaces the old one, so parsing twice does not duplicate groups.
        mvarQueryDashBoardGroups = New QueryDashBoardGroups(Me)

        If Not qdgNode Is Nothing Then
            ' GetElementsByTagName returns descendants at any depth. Unlike the
            ' QueryDashBoardGroups getter, no IsValidDocument filter is applied here.
            For Each node As XmlNode In qdgNode.GetElementsByTagName("QueryDashBoardGroup")
                Dim qdg As QueryDashBoardGroup = New QueryDashBoardGroup(Me, CType(node, XmlElement))
                mvarQueryDashBoardGroups.Add(qdg)
            Next
        End If

        ' The section is cached only if it sits directly under the root. BuildXmlDocument creates
        ' one when it is absent.
        Dim xpath As String = "/" + xmlRoot.Name + "/LinkedParameters"
        Dim xns As XmlNodeList = xmlRoot.SelectNodes(xpath)
        If xns.Count > 0 Then
            mvarLinkedParametersItem = CType(xns(0), XmlElement)
        End If

        ' Set unconditionally once parsing completes without an exception.
        mvarIsValidDocument = True
    End Sub
#Region "Init Functions"
    '15.07.2010.
    Private Sub InitialiseDocument()

        ' Loads mvarItemFile, requires a QueryDashBoard root whose first three attributes are
        ' name, location and Direction in that order, caches the top-level sections and loads
        ' groups. It adds missing LinkedParameters and Comments sections and saves the file back.
        ' mvarIsValidDocument becomes True only when every step succeeds.
        Dim el As XmlElement
        Dim eln As XmlNode

        ' In unstable mode a message box is shown and Init runs, and the load below still follows.
        If VersionSwitch.IsStableVersion = False Then
            MessageBox.Show("Old init function called in unstable mode in QueryDashboard", "GarroTix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Init()
        End If
        Try

            ' Cleared first, so every early Exit Sub below leaves the document marked invalid.
            mvarIsValidDocument = False

            mvarQueryDocument = New CubePlayerXmlDocument

            ' A missing or malformed file throws here, and the exception is reported through the
            ' catch at the end.
            mvarQueryDocument.Load(mvarItemFile)

            Dim el0 As System.Xml.XmlNodeList = mvarQueryDocument.GetElementsByTagName("QueryDashBoard")

            If el0.Count <= 0 Then Exit Sub

            eln = el0.Item(0)

            If eln.Name <> "QueryDashBoard" Then Exit Sub

            ' For example, <QueryDashBoard name="Sales" location="C:\dash" Direction="Vertical"
            ' description=""> passes these checks, while the same attributes with location first
            ' are rejected.
            If eln.Attributes.Count < 3 Then Exit Sub

            If Not eln.Attributes(0).Name.Equals("name") Then Exit Sub

            If Not eln.Attributes(1).Name.Equals("location") Then Exit Sub

            If Not eln.Attributes(2).Name.Equals("Direction") Then Exit Sub

            ' The name is taken from the file, but the location check below uses the location set
            ' by the constructor, not the file's location attribute.
            mvarItemName = eln.Attributes("name").Value

            If mvarItemName.Trim.Equals("") Then Exit Sub

            If mvarItemLocation.Trim.Equals("") Then Exit Sub

            ' Description is read only when it is the fourth attribute.
            If eln.Attributes.Count > 3 Then
                If eln.Attributes(3).Name = "description" Then
                    mvarItemDescription = eln.Attributes("description").Value
                End If
            End If

            mvarItemRoot = CType(eln, XmlElement)

            ' A root with no children exits here, leaving the document loaded but marked invalid
            ' and unsaved.
            If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub

            Dim dosc As String = mvarItemRoot.Attributes("Direction").Value

            ' NameOf gives the literal names "Horizontal" and "Vertical". Any other value,
            ' including a different letter case, falls back to Horizontal.
            If dosc = NameOf(QueryDocumentDirection.Horizontal) Then
                mvarDirection = QueryDocumentDirection.Horizontal
            ElseIf dosc = NameOf(QueryDocumentDirection.Vertical) Then
                mvarDirection = QueryDocumentDirection.Vertical
            Else
                mvarDirection = QueryDocumentDirection.Horizontal
            End If

            If mvarItemName.Trim.Equals("") Then Exit Sub

            ' Only direct children of the root are looked at. When a section appears more than
            ' once, the last one wins.
            For Each el In mvarItemRoot.ChildNodes

                Select Case el.Name

                    Case "QueryDashBoardGroups"
                        mvarItemQueryDashBoardGroups = CType(el, XmlElement)

                    Case ELEMENT_LINKED_PARAMETERS
                        mvarLinkedParametersItem = CType(el, XmlElement)

                    Case "Comments"
                        mvarItemComments = CType(el, XmlElement)

                End Select

            Next

            'Group 

            If mvarItemQueryDashBoardGroups Is Nothing Then Exit Sub
            If mvarItemQueryDashBoardGroups.ChildNodes Is Nothing Then Exit Sub
            If mvarItemQueryDashBoardGroups.ChildNodes.Count <= 0 Then Exit Sub

            ' Reading the property fills mvarQueryDashBoardGroups from the cached groups element.
            ' That is why the checks below test the field.
            Dim ldgs As QueryDashBoardGroups = Me.QueryDashBoardGroups

            If mvarQueryDashBoardGroups Is Nothing Then Exit Sub
            If mvarQueryDashBoardGroups.Count <= 0 Then Exit Sub

            ' The sections are added only after at least one group loaded. A dashboard without
            ' groups exits above without them.
            If mvarLinkedParametersItem Is Nothing Then
                mvarLinkedParametersItem = mvarQueryDocument.CreateElement(ELEMENT_LINKED_PARAMETERS)
                mvarItemRoot.AppendChild(mvarLinkedParametersItem)
            End If

            ' A new Comments element gets an empty CDATA child, which is the form ItemComments
            ' reads.
            If mvarItemComments Is Nothing Then
                mvarItemComments = mvarQueryDocument.CreateElement("Comments")
                mvarItemRoot.AppendChild(mvarItemComments)
                Dim cdsecComments As XmlCDataSection = mvarQueryDocument.CreateCDataSection("")
                mvarItemComments.AppendChild(cdsecComments)
            End If

            ' Loading can therefore rewrite the file on disk. The encoding comes from the
            ' document's declaration.
            QueryDocument.Save(mvarItemFile)
            mvarIsValidDocument = True

        Catch ex As Exception
            ' Errors are reported through Ostalo.Msg with the file path, not thrown to the caller.
            Ostalo.Msg(ex, Me, Nothing, Ostalo.MsgType.ErrorReadingFile, mvarItemFile)
        End Try

    End Sub
    ''' <summary>
    ''' Follows the same steps as InitialiseDocument, but writes the file through a StreamWriter.
    ''' </summary>
    Private Sub InitialiseDocumentRegisteredObject()

        Dim el As XmlElement
        Dim eln As XmlNode

        If VersionSwitch.IsStableVersion = False Then
            MessageBox.Show("Old init function called in unstable mode in QueryDashboard", "GarroTix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Init()
        End If
        Try

            mvarIsValidDocument = False
            mvarQueryDocument = New CubePlayerXmlDocument
            mvarQueryDocument.Load(mvarItemFile)

            Dim el0 As System.Xml.XmlNodeList = mvarQueryDocument.GetElementsByTagName("QueryDashBoard")

            If el0.Count <= 0 Then Exit Sub

            eln = el0.Item(0)

            If eln.Name <> "QueryDashBoard" Then Exit Sub

            If eln.Attributes.Count < 3 Then Exit Sub

            If Not eln.Attributes(0).Name.Equals("name") Then Exit Sub

            If Not eln.Attributes(1).Name.Equals("location") Then Exit Sub

            If Not eln.Attributes(2).Name.Equals("Direction") Then Exit Sub

            mvarItemName = eln.Attributes("name").Value

            If mvarItemName.Trim.Equals("") Then Exit Sub

            ' As in InitialiseDocument, this location comes from the constructor or validation,
            ' not from the file.
            If mvarItemLocation.Trim.Equals("") Then Exit Sub

            If eln.Attributes.Count > 3 Then
                If eln.Attributes(3).Name = "description" Then
                    mvarItemDescription = eln.Attributes("description").Value
                End If
            End If

            mvarItemRoot = CType(eln, XmlElement)

            If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub

            Dim dosc As String = mvarItemRoot.Attributes("Direction").Value

            If dosc = NameOf(QueryDocumentDirection.Horizontal) Then
                mvarDirection = QueryDocumentDirection.Horizontal
            ElseIf dosc = NameOf(QueryDocumentDirection.Vertical) Then
                mvarDirection = QueryDocumentDirection.Vertical
            Else
                mvarDirection = QueryDocumentDirection.Horizontal
            End If

            If mvarItemName.Trim.Equals("") Then Exit Sub

            For Each el In mvarItemRoot.ChildNodes

                Select Case el.Name

                    Case "QueryDashBoardGroups"
                        mvarItemQueryDashBoardGroups = CType(el, XmlElement)

                    Case ELEMENT_LINKED_PARAMETERS
                        mvarLinkedParametersItem = CType(el, XmlElement)

                    Case "Comments"
                        mvarItemComments = CType(el, XmlElement)

                End Select

            Next


            'Group 

            If mvarItemQueryDashBoardGroups Is Nothing Then Exit Sub
            If mvarItemQueryDashBoardGroups.ChildNodes Is Nothing Then Exit Sub
            If mvarItemQueryDashBoardGroups.ChildNodes.Count <= 0 Then Exit Sub

            Dim ldgs As QueryDashBoardGroups = Me.QueryDashBoardGroups

            If mvarQueryDashBoardGroups Is Nothing Then Exit Sub
            If mvarQueryDashBoardGroups.Count <= 0 Then Exit Sub

            'LinkedParameters
            If mvarLinkedParametersItem Is Nothing Then
                mvarLinkedParametersItem = mvarQueryDocument.CreateElement(ELEMENT_LINKED_PARAMETERS)
                mvarItemRoot.AppendChild(mvarLinkedParametersItem)
            End If

            If mvarItemComments Is Nothing Then
                mvarItemComments = mvarQueryDocument.CreateElement("Comments")
                mvarItemRoot.AppendChild(mvarItemComments)
                Dim cdsecComments As XmlCDataSection = mvarQueryDocument.CreateCDataSection("")
                mvarItemComments.AppendChild(cdsecComments)
            End If

            ' When saving to a TextWriter, XmlDocument writes in the writer's encoding and puts
            ' that encoding into the declaration. The file's encoding therefore comes from
            ' EncodingUtility, not from the declaration.
            Dim sw As New System.IO.StreamWriter(mvarItemFile, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding) '06.08.2011.
            ' False for the append argument means the file is overwritten, not added to.
            QueryDocument.Save(sw) '06.08.2011.

            If Not sw Is Nothing Then sw.Close()  '06.08.2011.

            mvarIsValidDocument = True

        Catch ex As Exception
            Ostalo.Msg(ex, Me, Nothing, Ostalo.MsgType.ErrorReadingFile, mvarItemFile)
        End Try

    End Sub
#End Region
    ''' <summary>
    ''' Reads name, description and location from the attributes in any order, builds the path
    ''' location + "\" + name + ".dashboard-cfg", and returns True only if that file exists. The
    ''' fields are set even when the result is False.
    ''' </summary>
    Private Function ValidateProjectElement(ByVal MyNode As XmlElement) As Boolean

        ' The element must be named QueryDashBoard and carry at least one attribute.
        If Not MyNode.Name = "QueryDashBoard" Then
            Return False
        End If

        If MyNode.Attributes.Count <= 0 Then
            Return False
        End If

        For Each elAtr As XmlAttribute In MyNode.Attributes
            Select Case elAtr.Name
                Case "name"
                    mvarItemName = elAtr.Value
                Case "description"
                    mvarItemDescription = elAtr.Value
                Case "location"
                    mvarItemLocation = elAtr.Value
            End Select
        Next

        ' Both name and location must be non-blank. For example, name="Sales" with
        ' location="C:\dash" checks "C:\dash\Sales.dashboard-cfg".
        If mvarItemName.Trim.Equals("") Then Return False
        If mvarItemLocation.Trim.Equals("") Then Return False

        mvarItemFile = mvarItemLocation & "\" & mvarItemName & ".dashboard-cfg"

        Dim fiFile As New System.IO.FileInfo(mvarItemFile)
        If fiFile.Exists Then Return True

        Return False

    End Function

    Friend Property ClientElement() As XmlElement
        Get
            Return mvarClientElement
        End Get
        Set(ByVal Value As XmlElement)

            ' An element that fails validation is not stored, but validation has still overwritten
            ' the name, description, location and file fields.
            If ValidateProjectElement(Value) Then
                mvarClientElement = Value
            End If

        End Set
    End Property
    ''' <summary>
    ''' Does nothing unless a fixed local folder exists. When it does, the built document is written
    ''' to a fixed file name there.
    ''' </summary>
    Public Sub Save()
        'Ovo je samo test kod za cuvanje dokumenta
        If System.IO.Directory.Exists("C:\Documents and Settings\jdoe\Desktop\testxml\") Then
            Dim spath As String = "C:\Documents and Settings\jdoe\Desktop\testxml\querydashboard.xml"
            Dim doc As XmlDocument = BuildXmlDocument()
            doc.Save(spath)
        End If
    End Sub
    Public Sub Save(ByVal path As String)
        ' Building changes the live QueryDocument in place before it is written to the given path.
        Dim doc As XmlDocument = BuildXmlDocument()
        doc.Save(path)
    End Sub

    '15.07.2010.
    Public Function CreateXMLNode() As Boolean

        ' In unstable mode the document is only rebuilt in memory, and True is returned without
        ' writing the file.
        If VersionSwitch.IsStableVersion = False Then
            MessageBox.Show("Old CreateXmlNode function called in unstable mode in QueryDashboard", "GarroTix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BuildXmlDocument()
            Return True
        End If

        Try

            ' Cleared first. The result is whatever InitialiseDocument leaves, and False when an
            ' exception is caught, since the function then returns its default.
            mvarIsValidDocument = False

            'Evidentiraj da li postoji bar jedna grupa sa bar jednim panelom
            Dim bnonespaces As Boolean = False
            Dim igroups As Integer = 0
            Dim ipanels As Integer = 0

            ' At least one group must have at least one panel, and the dashboard must have a name.
            ' Otherwise False is returned and nothing is written.
            If mvarQueryDashBoardGroups Is Nothing Then Return False
            If mvarQueryDashBoardGroups.Count <= 0 Then Return False

            For Each qg As QueryDashBoardGroup In mvarQueryDashBoardGroups
                If Not qg.QueryDashBoardPanels Is Nothing Then
                    If qg.QueryDashBoardPanels.Count > 0 Then
                        bnonespaces = True
                        Exit For
                    End If
                End If
            Next

            If mvarItemName = "" Then Return False
            If bnonespaces = False Then Return False

            ' A new empty document replaces the old one. Because the field is not Nothing, the
            ' QueryDocument getter below returns it without adding a default root.
            mvarQueryDocument = New CubePlayerXmlDocument

            Dim xmld As XmlDeclaration = mvarQueryDocument.CreateXmlDeclaration("1.0", "UTF-16", "")

            '######################################	
            '	Insert Into QueryDashBoard
            '######################################
            mvarItemRoot = QueryDocument.CreateElement("QueryDashBoard")

            ' The attributes are written in the order InitialiseDocument checks, name, location,
            ' Direction and then description, so the reload below accepts this root.
            mvarItemRoot.SetAttribute("name", mvarItemName)
            mvarItemRoot.SetAttribute("location", mvarItemLocation)
            mvarItemRoot.SetAttribute("Direction", DeclaredName(Direction))
            mvarItemRoot.SetAttribute("description", mvarItemDescription)

            ' The Comments section is written with an empty CDATA child, so any comment held
            ' before is not carried over.
            mvarItemComments = QueryDocument.CreateElement("Comments")
            mvarItemRoot.AppendChild(mvarItemComments)
            Dim cdsecComments As XmlCDataSection = QueryDocument.CreateCDataSection("")
            mvarItemComments.AppendChild(cdsecComments)

            ' The declaration is inserted in front of the root after the root is appended, so it
            ' ends up first in the file.
            mvarQueryDocument.AppendChild(mvarItemRoot)
            mvarQueryDocument.InsertBefore(xmld, mvarItemRoot)

            mvarItemQueryDashBoardGroups = QueryDocument.CreateElement("QueryDashBoardGroups")
            mvarItemRoot.AppendChild(mvarItemQueryDashBoardGroups)

            ' Only groups that have panels are written, numbered in order whatever their own
            ' names. For example, groups X (2 panels), Y (none) and Z (1 panel) become Group1 and
            ' Group2.
            For Each qg As QueryDashBoardGroup In mvarQueryDashBoardGroups
                If Not qg.QueryDashBoardPanels Is Nothing Then
                    If qg.QueryDashBoardPanels.Count > 0 Then
                        igroups += 1
                        Dim elgroup As XmlElement = QueryDocument.CreateElement("QueryDashBoardGroup")
                        ' Groups and panels both get Lag "0" here, whatever values the objects
                        ' hold.
                        elgroup.SetAttribute("name", "Group" & igroups.ToString)
                        elgroup.SetAttribute("Lag", "0")
                        mvarItemQueryDashBoardGroups.AppendChild(elgroup)
                        Dim elpanels As XmlElement = QueryDocument.CreateElement("QueryDashBoardPanels")
                        elgroup.AppendChild(elpanels)
                        ipanels = 0
                        For Each p As QueryDashBoardPanel In qg.QueryDashBoardPanels
                            ipanels += 1
                            Dim elpanel As XmlElement = Nothing
                            elpanel = QueryDocument.CreateElement("QueryDashBoardPanel")
                            ' Panels keep their own names. Each gets placeholder children with an
                            ' Unknown panel type, empty server, data source, database and cube
                            ' names, an empty MDX CDATA section and empty query lists.
                            elpanel.SetAttribute("name", p.ItemName)
                            elpanel.SetAttribute("description", "")
                            elpanel.SetAttribute("Lag", "0")
                            elpanels.AppendChild(elpanel)

                            Dim eltemp As XmlElement
                            eltemp = QueryDocument.CreateElement("PanelType")
                            eltemp.SetAttribute("value", QueryPanelTypeEnum.Unknown.ToString)
                            elpanel.AppendChild(eltemp)

                            eltemp = QueryDocument.CreateElement("Server")
                            eltemp.SetAttribute("name", "")
                            elpanel.AppendChild(eltemp)

                            eltemp = QueryDocument.CreateElement("datasourceinfo")
                            eltemp.SetAttribute("name", "")
                            elpanel.AppendChild(eltemp)

                            eltemp = QueryDocument.CreateElement("Database")
                            eltemp.SetAttribute("name", "")
                            elpanel.AppendChild(eltemp)

                            eltemp = QueryDocument.CreateElement("Cube")
                            eltemp.SetAttribute("name", "")
                            elpanel.AppendChild(eltemp)

                            eltemp = QueryDocument.CreateElement("MdxCommand")
                            elpanel.AppendChild(eltemp)
                            cdsecComments = QueryDocument.CreateCDataSection("")
                            eltemp.AppendChild(cdsecComments)

                            eltemp = QueryDocument.CreateElement("QueryInternalQueries")
                            elpanel.AppendChild(eltemp)

                            eltemp = QueryDocument.CreateElement("QueryParameters")
                            elpanel.AppendChild(eltemp)

                        Next
                    End If
                End If
            Next

            ' The new skeleton overwrites the file at mvarItemFile.
            QueryDocument.Save(mvarItemFile)

            ' The groups are cleared so that the reload below builds them again from the file just
            ' written.
            Me.QueryDashBoardGroups.Clear()

            ' Reloading sets the root, the cached sections and the groups from disk, and also sets
            ' mvarIsValidDocument.
            InitialiseDocument()

            Return mvarIsValidDocument


        Catch ex As Exception

        End Try

    End Function
    '30.08.2010.
    Public Function SaveDocument() As Boolean

        ' Writes the whole document to ItemFile. Any exception, such as an empty path or a write
        ' failure, gives False instead of being thrown.
        Try

            QueryDocument.Save(Me.ItemFile)
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function RegisterQueryDocumentGroup(ByRef MyQueryLayoutGroup As QueryDashBoardGroup, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean

        ' A group whose name already exists, compared case-sensitively, makes the method return
        ' True with no changes.
        If Not mvarQueryDashBoardGroups Is Nothing Then
            If mvarQueryDashBoardGroups.Count > 0 Then
                For Each qg As QueryDashBoardGroup In mvarQueryDashBoardGroups
                    If qg.ItemName = MyQueryLayoutGroup.ItemName Then
                        Return True
                    End If
                Next
            End If
        End If

        Try
            ' The tooltip is reset so that the next tooltip read counts the changed groups.
            ResetToolTip()

            ' The groups section is created on first use, which needs mvarItemRoot to be set.
            If mvarItemQueryDashBoardGroups Is Nothing Then
                mvarItemQueryDashBoardGroups = QueryDocument.CreateElement("QueryDashBoardGroups")
                mvarItemRoot.AppendChild(mvarItemQueryDashBoardGroups)
            End If

            ' The new group gets one panel named "Panel1" with the same placeholder children
            ' CreateXMLNode writes.
            Dim elgroup As XmlElement = QueryDocument.CreateElement("QueryDashBoardGroup")
            elgroup.SetAttribute("name", MyQueryLayoutGroup.ItemName)
            elgroup.SetAttribute("Lag", "0")
            mvarItemQueryDashBoardGroups.AppendChild(elgroup)
            Dim elpanels As XmlElement = QueryDocument.CreateElement("QueryDashBoardPanels")
            elgroup.AppendChild(elpanels)
            Dim elpanel As XmlElement = Nothing
            elpanel = QueryDocument.CreateElement("QueryDashBoardPanel")
            elpanel.SetAttribute("name", "Panel1")
            elpanel.SetAttribute("description", "")
            elpanel.SetAttribute("Lag", "0")
            elpanels.AppendChild(elpanel)

            Dim eltemp As XmlElement
            eltemp = QueryDocument.CreateElement("PanelType")
            eltemp.SetAttribute("value", QueryPanelTypeEnum.Unknown.ToString)
            elpanel.AppendChild(eltemp)

            eltemp = QueryDocument.CreateElement("Server")
            eltemp.SetAttribute("name", "")
            elpanel.AppendChild(eltemp)

            eltemp = QueryDocument.CreateElement("datasourceinfo")
            eltemp.SetAttribute("name", "")
            elpanel.AppendChild(eltemp)

            eltemp = QueryDocument.CreateElement("Database")
            eltemp.SetAttribute("name", "")
            elpanel.AppendChild(eltemp)

            eltemp = QueryDocument.CreateElement("Cube")
            eltemp.SetAttribute("name", "")
            elpanel.AppendChild(eltemp)

            eltemp = QueryDocument.CreateElement("MdxCommand")
            elpanel.AppendChild(eltemp)
            Dim cdsecComments As XmlCDataSection = QueryDocument.CreateCDataSection("")
            eltemp.AppendChild(cdsecComments)


            eltemp = QueryDocument.CreateElement("QueryInternalQueries")
            elpanel.AppendChild(eltemp)

            eltemp = QueryDocument.CreateElement("QueryParameters")
            elpanel.AppendChild(eltemp)

            ' The file is saved before the group object is given its element, so the file already
            ' holds the new group.
            SaveDocument()
            ' The group object is bound to its new element through ItemRoot. An exception at any
            ' point is caught, and the method returns False.
            MyQueryLayoutGroup.ItemRoot = elgroup
            Return True

        Catch ex As Exception

        End Try

    End Function

    Public Function UnRegisterQueryDocumentGroup(ByRef MyGroup As QueryDashBoardGroup, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean

        Dim ifound As Integer
        Dim ifound0 As Integer
        Dim bfound As Boolean

        ' False when there is no groups section, no group passed in, or no group objects loaded.
        If mvarItemQueryDashBoardGroups Is Nothing Then Return False
        If mvarItemQueryDashBoardGroups.ChildNodes Is Nothing Then Return False
        If mvarItemQueryDashBoardGroups.ChildNodes.Count <= 0 Then Return False
        If MyGroup Is Nothing Then Return False

        If mvarQueryDashBoardGroups Is Nothing Then Return False
        If mvarQueryDashBoardGroups.Count <= 0 Then Return False

        bfound = False
        Me.ResetToolTip()

        ' The group is looked up by case-insensitive name. For example, "GROUP1" finds Group1.
        For ifound = 0 To mvarQueryDashBoardGroups.Count - 1
            If mvarQueryDashBoardGroups.Item(ifound).ItemName.ToUpper.Equals(MyGroup.ItemName.ToUpper) Then
                bfound = True
                Exit For
            End If
        Next

        Try

            If bfound Then

                ' RemoveChild throws when the group's element is not a child of the groups
                ' section. The catch at the end then returns False without removing anything else.
                If Not MyGroup.ItemRoot Is Nothing Then
                    Me.mvarItemQueryDashBoardGroups.RemoveChild(MyGroup.ItemRoot)
                End If

                If Not MyGroup.QueryDashBoardPanels Is Nothing Then
                    If MyGroup.QueryDashBoardPanels.Count > 0 Then

                        Try

                            ' Panels are unregistered from the last index to the first, so
                            ' removals do not shift the indices still to be visited. A failure on
                            ' one panel is swallowed, and the loop goes on.
                            For ifound0 = MyGroup.QueryDashBoardPanels.Count - 1 To 0 Step -1

                                Try
                                    If MyGroup.QueryDashBoardPanels.Count > 0 Then
                                        If Not MyGroup.QueryDashBoardPanels.Item(ifound0) Is Nothing Then
                                            MyGroup.UnRegisterQueryLayoutPanel(MyGroup.QueryDashBoardPanels.Item(ifound0), MyErrorInfo, False)
                                        End If
                                    End If

                                Catch ex As Exception

                                End Try

                            Next

                        Catch ex As Exception
                        End Try

                        ' The panel collection is cleared even if some unregister calls failed.
                        MyGroup.QueryDashBoardPanels.Clear()

                    End If
                End If
                Me.mvarQueryDashBoardGroups.Remove(MyGroup)

                ' MyGroup is ByRef, so the caller's variable becomes Nothing.
                If Not MyGroup Is Nothing Then MyGroup = Nothing
                ' The linked-parameter section is left as it is. Entries that name this group stay
                ' in the file.
                SaveDocument()
                Return True
            End If

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Removes every group element and group object and then saves. It returns False when either is
    ''' already empty, and also on an exception.
    ''' </summary>
    Public Function UnRegisterQueryDocumentGroups(ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean

        If mvarItemQueryDashBoardGroups Is Nothing Then Return False
        If mvarItemQueryDashBoardGroups.ChildNodes Is Nothing Then Return False
        If mvarItemQueryDashBoardGroups.ChildNodes.Count <= 0 Then Return False

        If mvarQueryDashBoardGroups Is Nothing Then Return False
        If mvarQueryDashBoardGroups.Count <= 0 Then Return False

        Try
            ResetToolTip()
            ' RemoveAll also removes the section's attributes along with its children.
            mvarItemQueryDashBoardGroups.RemoveAll()
            mvarQueryDashBoardGroups.Clear()
            SaveDocument()
            Return True
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Renames a group only when it belongs to its dashboard's collection by ObjectID and no other
    ''' group there has MyNewName, compared case-sensitively. The XML attribute changes first, then
    ''' the file is saved, then ItemName changes, and then GroupChanged updates linked parameters.
    ''' </summary>
    Public Function RenameQueryDocumentGroup(ByVal MyQueryDocumentGroup As QueryDashBoardGroup, ByVal MyNewName As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean

        Dim sold As String
        Dim bfound As Boolean
        Dim ldge As QueryDashBoardGroup = Nothing

        ' The checks go through MyQueryDocumentGroup.QueryDashBoard, the dashboard the group
        ' points to, while the saves and link updates below run on this instance.
        If MyQueryDocumentGroup.QueryDashBoard Is Nothing Then Return False
        If MyQueryDocumentGroup.QueryDashBoard.QueryDashBoardGroups Is Nothing Then Return False
        If MyQueryDocumentGroup.QueryDashBoard.QueryDashBoardGroups.Count <= 0 Then Return False

        If MyQueryDocumentGroup.ItemRoot Is Nothing Then Return False

        sold = MyQueryDocumentGroup.ItemName

        ' Renaming to the exact same name returns True with no changes and no save.
        If sold.Equals(MyNewName) Then Return True

        bfound = False

        ResetToolTip()

        ' Membership is checked by ObjectID, so a group object with a matching name but a
        ' different ID is not accepted.
        For Each ldg As QueryDashBoardGroup In MyQueryDocumentGroup.QueryDashBoard.QueryDashBoardGroups
            If ldg.ObjectID.Equals(MyQueryDocumentGroup.ObjectID) Then
                bfound = True
                Exit For
            End If
        Next

        If Not bfound Then Return False

        bfound = False

        ' For example, renaming Group2 to "Group1" while another group named Group1 exists returns
        ' False.
        For Each ldg As QueryDashBoardGroup In MyQueryDocumentGroup.QueryDashBoard.QueryDashBoardGroups
            If Not ldg.ObjectID.Equals(MyQueryDocumentGroup.ObjectID) Then
                If ldg.ItemName.Equals(MyNewName) Then
                    bfound = True
                    Exit For
                End If
            End If
        Next

        If bfound Then Return False

        bfound = False

        For Each ldg As QueryDashBoardGroup In MyQueryDocumentGroup.QueryDashBoard.QueryDashBoardGroups
            If ldg.ObjectID.Equals(MyQueryDocumentGroup.ObjectID) Then
                bfound = True
                ldge = ldg
                Exit For
            End If
        Next

        If Not bfound Then Return False

        Try
            ' The attribute is changed on the group's own cached element, so the next SaveDocument
            ' writes the new name.
            ldge.ItemRoot.SetAttribute("name", MyNewName)
            SaveDocument()
            ldge.ItemName = MyNewName

            MyQueryDocumentGroup = ldge
            ' GroupChanged moves link entries from the old name to the new one and saves again.
            ' Any exception in this block gives False.
            GroupChanged(MyQueryDocumentGroup, sold)

            Return True

        Catch ex As Exception
        End Try

    End Function

    '30.08.2010.
    Public Function RenameQueryDocumentPanel(ByVal MyQueryLayoutPanel As QueryDashBoardPanel, ByVal MyNewName As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase, Optional ByVal MyReset As Boolean = False) As Boolean

        Dim sold As String
        Dim bfound As Boolean
        Dim panel As QueryDashBoardPanel = Nothing

        ' Renames a panel within its group by the same steps as RenameQueryDocumentGroup: ObjectID
        ' membership, a case-sensitive duplicate check within the group, the attribute change, a
        ' save, then ItemName and the linked-parameter update.
        If MyQueryLayoutPanel.QueryDashBoard Is Nothing Then Return False
        If MyQueryLayoutPanel.QueryDashBoardGroup Is Nothing Then Return False
        If MyQueryLayoutPanel.QueryDashBoardGroup.QueryDashBoardPanels Is Nothing Then Return False
        If MyQueryLayoutPanel.QueryDashBoardGroup.QueryDashBoardPanels.Count <= 0 Then Return False

        If MyQueryLayoutPanel.ItemRoot Is Nothing Then Return False

        sold = MyQueryLayoutPanel.ItemName

        ' The same name returns True without any changes.
        If sold.Equals(MyNewName) Then Return True

        bfound = False

        ResetToolTip()

        For Each p As QueryDashBoardPanel In MyQueryLayoutPanel.QueryDashBoardGroup.QueryDashBoardPanels
            If p.ObjectID.Equals(MyQueryLayoutPanel.ObjectID) Then
                bfound = True
                Exit For
            End If
        Next

        If Not bfound Then Return False

        bfound = False

        ' Duplicate names are checked only within the panel's own group. Panels in other groups
        ' may share the name.
        For Each p As QueryDashBoardPanel In MyQueryLayoutPanel.QueryDashBoardGroup.QueryDashBoardPanels
            If Not p.ObjectID.Equals(MyQueryLayoutPanel.ObjectID) Then
                If p.ItemName.Equals(MyNewName) Then
                    bfound = True
                    Exit For
                End If
            End If
        Next

        If bfound Then Return False

        bfound = False

        For Each p As QueryDashBoardPanel In MyQueryLayoutPanel.QueryDashBoardGroup.QueryDashBoardPanels
            If p.ObjectID.Equals(MyQueryLayoutPanel.ObjectID) Then
                bfound = True
                panel = p
                Exit For
            End If
        Next

        If Not bfound Then Return False

        Try
            ' The name attribute on the panel's cached element is changed first, so the save right
            ' after writes it.
            panel.ItemRoot.SetAttribute("name", MyNewName)

            SaveDocument()
            panel.ItemName = MyNewName

            MyQueryLayoutPanel = panel
            ' PanelChanged with the old name moves link entries to the new name and saves the
            ' document again.
            PanelChanged(MyQueryLayoutPanel, sold)

            Return True

        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Returns the lowest "GroupN" not in use, compared case-sensitively. For example, groups
    ''' Group1 and Group3 give "Group2", and no groups at all give "Group1".
    ''' </summary>
    Public Function GetQueryDocumentGroupName() As String

        Dim sname As String = "Group"
        Dim ifound As Integer
        Dim ifound0 As Integer
        Dim bfound As Boolean

        ' Reading the property may load groups from the XML before the check.
        If Me.QueryDashBoardGroups.Count <= 0 Then Return "Group1"

        ' Each candidate is checked against every group, so the cost grows with the number of
        ' groups times the number tried.
        For ifound0 = 1 To 100000
            sname = "Group" & ifound0.ToString

            bfound = False

            For ifound = 0 To Me.QueryDashBoardGroups.Count - 1
                If Me.QueryDashBoardGroups.Item(ifound).ItemName.Equals(sname) Then
                    bfound = True
                    Exit For
                End If
            Next

            If bfound = False Then Return sname

            ' When all 100000 numbered names are taken, a GUID from GuidHelper is used as the
            ' suffix instead.
            If ifound0 = 100000 Then
                sname = "Group" & GarroTix.Strings.GuidHelper.GetGUID(False, False)
                Return sname
            End If

        Next

        Return "Group" & GarroTix.Strings.GuidHelper.GetGUID(False, False)

    End Function

    ''' <summary>
    ''' Returns "" until a root element has been set.
    ''' </summary>
    Public Function GetOuterXML() As String
        Dim sout As String = ""
        If (mvarItemRoot Is Nothing) Then Return sout
        Return mvarItemRoot.OuterXml
    End Function
    Public Function GetInnerXML() As String
        Dim sout As String = ""
        If (mvarItemRoot Is Nothing) Then Return sout
        Return mvarItemRoot.InnerXml
    End Function

    ''' <summary>
    ''' Changes the name in memory and on the root element only. Nothing is saved, and the file path
    ''' stays the same. mvarItemRoot must be set.
    ''' </summary>
    Public Sub ChangeDashboardName(ByVal newName As String)
        Me.mvarItemName = newName
        Me.mvarItemRoot.SetAttribute("name", mvarItemName)
    End Sub

    ''' <summary>
    ''' Comment text is the content of the first child of Comments when that child is a CDATA
    ''' section, with surrounding white space trimmed. Any other first child gives "".
    ''' </summary>
    Public Overrides Property ItemComments() As String
        Get

            Dim sout As String = ""

            ' A document without a Comments section reads as an empty comment.
            If (mvarItemComments Is Nothing) Then Return sout
            If (mvarItemComments.ChildNodes Is Nothing) Then Return sout
            If (mvarItemComments.ChildNodes.Count <= 0) Then Return sout

            If (mvarItemComments.ChildNodes(0).GetType() Is GetType(XmlCDataSection)) Then

                Dim cdsecComments As XmlCDataSection = CType(mvarItemComments.ChildNodes(0), XmlCDataSection)
                sout = CType(cdsecComments, XmlCharacterData).Value

            End If

            Return sout.Trim

        End Get
        Set(ByVal Value As String)

            ' Every branch that writes a value saves the whole document to mvarItemFile right
            ' away. Creating the section needs mvarItemRoot to be set.
            If mvarItemComments Is Nothing Then

                mvarItemComments = QueryDocument.CreateElement("Comments")
                mvarItemRoot.AppendChild(mvarItemComments)
                Dim cdsec As XmlCDataSection = QueryDocument.CreateCDataSection(Value)
                mvarItemComments.AppendChild(cdsec)
                QueryDocument.Save(mvarItemFile)

            Else

                ' A Comments element with no children gets a new CDATA child holding the value.
                If mvarItemComments.ChildNodes Is Nothing Or mvarItemComments.ChildNodes.Count <= 0 Then

                    'Ovo je bilo radjeno da se ispravi greska kod starih projekata koji su dokumenti 
                    'Definisan komentar na neispravan nacin.

                    Dim cdsec As XmlCDataSection = QueryDocument.CreateCDataSection(Value)
                    mvarItemComments.AppendChild(cdsec)
                    QueryDocument.Save(mvarItemFile)

                Else

                    ' When the first child is not a CDATA section, the value is not stored and
                    ' nothing is saved.
                    If mvarItemComments.ChildNodes(0).GetType() Is GetType(XmlCDataSection) Then
                        Dim cdsecComments As XmlCDataSection = CType(mvarItemComments.ChildNodes(0), XmlCDataSection)
                        CType(cdsecComments, XmlCharacterData).Value = Value
                        QueryDocument.Save(mvarItemFile)
                    End If

                End If

            End If

        End Set
    End Property

End Class
