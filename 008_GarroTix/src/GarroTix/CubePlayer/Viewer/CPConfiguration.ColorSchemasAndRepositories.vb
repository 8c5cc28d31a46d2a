' Reads three kinds of settings out of the viewer's XML configuration document: graph color
' schemas, local repositories and master catalog folders. It also writes the master catalog list
' back to that document. Each property walks the children of an XmlElement held in a field and
' accepts an entry only when its element has the expected name and a first child that is a
' non-empty CDATA section. The repository and catalog lists are kept in fields and reused once
' they hold items, while the color schema list is rebuilt on every read. ResetMasterCatalogs
' serializes the cached catalog list, so MasterCatalogs must have been read before it is called,
' and it then saves the file to disk.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports System.Data.OleDb
Imports GarroTix.CubePlayer.Viewer.FormMain
Imports GarroTix.CubePlayer.Viewer.Globals
Imports System.Xml
Imports System.Drawing
Imports GarroTix.Connectors.MSOlap80



Namespace GarroTix.CubePlayer.Viewer
Partial Public Class CPConfiguration
#Region "Members"

#Region "Constants"
    ' Knot Names
    ''' <summary>
    ''' Element names must match the file exactly, because entries are found by comparing names.
    ''' </summary>
    Private Const CP_LOCAL_REPOSITORY As String = "LocalRepository"
    ''' <summary>
    ''' Name of each child element under the master catalog list element; both the reader and
    ''' ResetMasterCatalogs use it, so stored entries are found again on the next load.
    ''' </summary>
    Private Const CP_MASTER_CATALOG As String = "MasterCatalog"
    ''' <summary>
    ''' Name of the container element that ResetMasterCatalogs creates under the configuration root
    ''' when the document has none.
    ''' </summary>
    Private Const CP_MASTER_CATALOGS As String = "MasterCatalogs"
#End Region


    
    ''' <summary>
    ''' Container element whose LocalRepository children are parsed by the LocalRepositories
    ''' property; while it is Nothing or has no children, that property returns an empty collection.
    ''' </summary>
    Private mvarItemLocalRepositories As XmlElement
    ''' <summary>
    ''' Container element for master catalog entries; MasterCatalogs reads it and
    ''' ResetMasterCatalogs rewrites its children, creating it if it is Nothing.
    ''' </summary>
    Private mvarItemMasterCatalogs As XmlElement
    ''' <summary>
    ''' Parsed repositories, filled lazily by LocalRepositories and reused as long as the collection
    ''' is not empty.
    ''' </summary>
    Private mvarLocalRepositories As LocalRepositories
    ''' <summary>
    ''' Parsed catalog folder list, created lazily by the MasterCatalogs getter; ResetMasterCatalogs
    ''' reads it and does not create it.
    ''' </summary>
    Private mvarMasterCatalogs As GarroTix.Strings.CPStrings

#End Region

#Region "Properties"

    ''' <summary>
    ''' Merges the solution client's built-in schemas with user-defined schemas stored in the
    ''' configuration XML, building a fresh collection on each read, so changes made to the returned
    ''' object are not kept between reads.
    ''' </summary>
    Public ReadOnly Property QueryGraphColorSchemas() As QueryGraphColorSchemas
        Get
            Dim enumerator As IEnumerator = Nothing
            Dim enumerator2 As IEnumerator = Nothing
            Dim node As XmlNode
            Dim clr As Color
            Dim colorSchema As QueryGraphColorSchema
            ' Stays Nothing unless the client has at least one schema, so callers must allow for a
            ' Nothing result.
            Dim schemas As QueryGraphColorSchemas = Nothing
            ' When the client has no schemas, the stored user schemas are not read at all, and the
            ' property returns Nothing even if the XML holds some.
            If ((FormMain.MainForm.SolutionClient.QueryGraphColorSchemas IsNot Nothing) AndAlso (FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0)) Then
                schemas = New QueryGraphColorSchemas
                ' Client schemas are added first, so built-in entries always come before the
                ' user-defined ones in the returned list.
                For Each clientSchema As QueryGraphColorSchema In FormMain.MainForm.SolutionClient.QueryGraphColorSchemas
                    schemas.Add(clientSchema)
                Next
                ' With no stored user schemas, the result is just the client's list.
                If (mvarGraphColorSchemas.ChildNodes Is Nothing) Then
                    Return schemas
                End If
                If (mvarGraphColorSchemas.ChildNodes.Count <= 0) Then
                    Return schemas
                End If
                Try
                    ' Enumerating an XmlNode walks its child nodes, so each iteration sees one
                    ' stored schema element or another child such as whitespace or a comment.
                    enumerator = mvarGraphColorSchemas.GetEnumerator
                    Do While enumerator.MoveNext
                        node = CType(enumerator.Current, XmlNode)
                        ' Only elements with the schema element name that have children are
                        ' parsed; empty or differently named nodes are passed over without error.
                        If ((node.Name = CP_GRAPH_SCHEMA) AndAlso ((node.ChildNodes IsNot Nothing) AndAlso (node.ChildNodes.Count > 0))) Then
                            colorSchema = New QueryGraphColorSchema
                            ' The name starts empty so that a schema whose XML never supplies a
                            ' usable name can be recognised after the loop and left out.
                            colorSchema.ItemName = String.Empty
                            ' Everything parsed from the configuration file is marked as user
                            ' defined, which tells these schemas apart from the client's entries
                            ' added above.
                            colorSchema.IsUserDefined = True
                            Try
                                enumerator2 = node.ChildNodes.GetEnumerator
                                Do While enumerator2.MoveNext
                                    Dim attribNode As XmlNode = CType(enumerator2.Current, XmlNode)
                                    ' Declared with an initializer inside the loop, so it is reset
                                    ' to False for every child and a valid flag from a previous
                                    ' color element cannot carry over.
                                    Dim fValid As Boolean = False
                                    ' Child order does not matter, and names outside these cases
                                    ' are ignored; if a name repeats, a later entry that parses
                                    ' overwrites the earlier value.
                                    Select Case attribNode.Name
                                        Case "ItemName"
                                            ' An ItemName element with no children ends the whole
                                            ' read at once, returning only the schemas gathered so
                                            ' far; the current schema and any later ones are not
                                            ' added.
                                            If (attribNode.ChildNodes Is Nothing) Then
                                                Return schemas
                                            End If
                                            If (attribNode.ChildNodes.Count <= 0) Then
                                                Return schemas
                                            End If
                                            ' The type check is exact, so a name stored as plain
                                            ' text instead of CDATA is not read, ItemName stays
                                            ' empty and the schema is dropped below.
                                            If (attribNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection)) Then
                                                Dim cdata As XmlCDataSection = CType(attribNode.ChildNodes.Item(0), XmlCDataSection)
                                                ' An empty CDATA section leaves the name empty,
                                                ' which has the same effect as a missing name.
                                                If (Not cdata.Value.Equals(String.Empty)) Then
                                                    colorSchema.ItemName = cdata.Value
                                                End If
                                            End If
                                        ' Every color element follows the same pattern: fValid
                                        ' goes into GetColorByNode and the returned color is
                                        ' applied only when fValid is True afterwards. Otherwise
                                        ' the property keeps the value it had when the
                                        ' QueryGraphColorSchema was constructed.
                                        Case "BackgroundColor"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.BackgroundColor = clr
                                            End If
                                        Case "PlotAreaColor"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.PlotAreaColor = clr
                                            End If
                                        ' The fifty data point colors map one to one from element
                                        ' name to property; supporting another data point means
                                        ' adding both a property on QueryGraphColorSchema and a
                                        ' matching case here.
                                        Case "DataPoint1Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint1Color = clr
                                            End If
                                        Case "DataPoint2Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint2Color = clr
                                            End If
                                        Case "DataPoint3Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint3Color = clr
                                            End If
                                        Case "DataPoint4Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint4Color = clr
                                            End If
                                        Case "DataPoint5Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint5Color = clr
                                            End If
                                        Case "DataPoint6Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint6Color = clr
                                            End If
                                        Case "DataPoint7Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint7Color = clr
                                            End If
                                        Case "DataPoint8Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint8Color = clr
                                            End If
                                        Case "DataPoint9Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint9Color = clr
                                            End If
                                        Case "DataPoint10Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint10Color = clr
                                            End If
                                        Case "DataPoint11Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint11Color = clr
                                            End If
                                        Case "DataPoint12Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint12Color = clr
                                            End If
                                        Case "DataPoint13Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint13Color = clr
                                            End If
                                        Case "DataPoint14Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint14Color = clr
                                            End If
                                        Case "DataPoint15Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint15Color = clr
                                            End If
                                        Case "DataPoint16Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint16Color = clr
                                            End If
                                        Case "DataPoint17Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint17Color = clr
                                            End If
                                        Case "DataPoint18Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint18Color = clr
                                            End If
                                        Case "DataPoint19Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint19Color = clr
                                            End If
                                        Case "DataPoint20Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint20Color = clr
                                            End If
                                        Case "DataPoint21Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint21Color = clr
                                            End If
                                        Case "DataPoint22Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint22Color = clr
                                            End If
                                        Case "DataPoint23Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint23Color = clr
                                            End If
                                        Case "DataPoint24Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint24Color = clr
                                            End If
                                        Case "DataPoint25Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint25Color = clr
                                            End If
                                        Case "DataPoint26Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint26Color = clr
                                            End If
                                        Case "DataPoint27Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint27Color = clr
                                            End If
                                        Case "DataPoint28Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint28Color = clr
                                            End If
                                        Case "DataPoint29Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint29Color = clr
                                            End If
                                        Case "DataPoint30Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint30Color = clr
                                            End If
                                        Case "DataPoint31Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint31Color = clr
                                            End If
                                        Case "DataPoint32Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint32Color = clr
                                            End If
                                        Case "DataPoint33Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint33Color = clr
                                            End If
                                        Case "DataPoint34Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint34Color = clr
                                            End If
                                        Case "DataPoint35Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint35Color = clr
                                            End If
                                        Case "DataPoint36Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint36Color = clr
                                            End If
                                        Case "DataPoint37Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint37Color = clr
                                            End If
                                        Case "DataPoint38Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint38Color = clr
                                            End If
                                        Case "DataPoint39Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint39Color = clr
                                            End If
                                        Case "DataPoint40Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint40Color = clr
                                            End If
                                        Case "DataPoint41Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint41Color = clr
                                            End If
                                        Case "DataPoint42Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint42Color = clr
                                            End If
                                        Case "DataPoint43Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint43Color = clr
                                            End If
                                        Case "DataPoint44Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint44Color = clr
                                            End If
                                        Case "DataPoint45Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint45Color = clr
                                            End If
                                        Case "DataPoint46Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint46Color = clr
                                            End If
                                        Case "DataPoint47Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint47Color = clr
                                            End If
                                        Case "DataPoint48Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint48Color = clr
                                            End If
                                        Case "DataPoint49Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint49Color = clr
                                            End If
                                        Case "DataPoint50Color"
                                            clr = Me.GetColorByNode(attribNode, fValid)
                                            If fValid Then
                                                colorSchema.DataPoint50Color = clr
                                            End If
                                    End Select
                                Loop
                            Finally
                                ' IEnumerator does not itself extend IDisposable, so the runtime
                                ' type is checked before disposing, as a For Each loop would do.
                                If TypeOf enumerator2 Is IDisposable Then
                                    TryCast(enumerator2, IDisposable).Dispose()
                                End If
                            End Try
                            ' Only named schemas are kept. For example, a stored schema with valid
                            ' colors but an ItemName CDATA of "" is parsed and then discarded.
                            If (Not colorSchema.ItemName.Equals(String.Empty)) Then
                                schemas.Add(colorSchema)
                            End If
                        End If
                    Loop
                Finally
                    If TypeOf enumerator Is IDisposable Then
                        TryCast(enumerator, IDisposable).Dispose()
                    End If
                End Try
            End If
            ' Reached both when the client had no schemas (Nothing) and after a full parse (client
            ' schemas followed by every named user schema).
            Return schemas
        End Get
    End Property

    ''' <summary>
    ''' Returns the repositories listed in the configuration. The list is parsed once and reused
    ''' from the field afterwards, so the property never returns Nothing.
    ''' </summary>
    Public ReadOnly Property LocalRepositories() As LocalRepositories
        Get
            Dim enumerator As IEnumerator = Nothing
            Dim repositoryItem As XmlElement
            Dim repository As LocalRepository
            Dim cdata As XmlCDataSection
            ' Created on first access, so callers always receive a collection even when the XML
            ' has no repositories.
            If (mvarLocalRepositories Is Nothing) Then
                mvarLocalRepositories = New LocalRepositories
            End If
            ' The XML is parsed only while the cached collection is empty. After any valid
            ' repository has been added, later reads skip the XML and later edits to the element
            ' are not seen. If none were valid, the XML is parsed again on each read.
            If (mvarLocalRepositories.Count = 0) Then
                If (mvarItemLocalRepositories Is Nothing) Then
                    Return mvarLocalRepositories
                End If
                If (mvarItemLocalRepositories.ChildNodes Is Nothing) Then
                    Return mvarLocalRepositories
                End If
                If (mvarItemLocalRepositories.ChildNodes.Count <= 0) Then
                    Return mvarLocalRepositories
                End If
                Try
                    ' Walks the direct children of the repositories container in document order.
                    enumerator = mvarItemLocalRepositories.ChildNodes.GetEnumerator
                    Do While enumerator.MoveNext
                        ' Each child is cast to XmlElement, so the container must hold only
                        ' elements; a comment or whitespace node there would make the cast throw
                        ' and end the read through the Finally block.
                        repositoryItem = CType(enumerator.Current, XmlElement)
                        ' An entry counts only when its name matches exactly and its first child
                        ' is a CDATA section; a path written as plain text is passed over.
                        If (repositoryItem.Name.Equals(CP_LOCAL_REPOSITORY) AndAlso ((repositoryItem.ChildNodes IsNot Nothing) AndAlso (repositoryItem.ChildNodes.Count > 0))) AndAlso (repositoryItem.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection)) Then
                            cdata = CType(repositoryItem.ChildNodes.Item(0), XmlCDataSection)
                            If (Not cdata.Value.Equals(String.Empty)) Then
                                ' The CDATA text is passed to the LocalRepository constructor, and
                                ' an empty string is filtered out before any object is built.
                                repository = New LocalRepository(cdata.Value)
                                ' Entries whose IsValid is False are dropped, so the collection
                                ' can be shorter than the number of stored elements.
                                If repository.IsValid Then
                                    mvarLocalRepositories.Add(repository, True)
                                End If
                            End If
                        End If
                    Loop
                Finally
                    If TypeOf enumerator Is IDisposable Then
                        TryCast(enumerator, IDisposable).Dispose()
                    End If
                End Try
            End If
            ' Returns the same instance on every call, so additions by callers stay visible to
            ' later reads.
            Return mvarLocalRepositories
        End Get
    End Property

    ''' <summary>
    ''' Builds the list of master catalog folders: the current MasterCatalogFolder first if it is
    ''' set, then each distinct non-empty folder stored in the configuration.
    ''' </summary>
    Public ReadOnly Property MasterCatalogs() As GarroTix.Strings.CPStrings
        Get
            Dim enumerator As IEnumerator = Nothing
            Dim catalogItem As XmlElement
            Dim cdata As XmlCDataSection
            ' Created lazily here. This is the only place in this file that creates the cache
            ' ResetMasterCatalogs depends on.
            If (mvarMasterCatalogs Is Nothing) Then
                mvarMasterCatalogs = New GarroTix.Strings.CPStrings
            End If
            ' A non-empty list is reused as it is, so a MasterCatalogFolder changed after the
            ' first read is not added again.
            If (mvarMasterCatalogs.Count > 0) Then
                Return mvarMasterCatalogs
            End If
            ' Putting the current folder in first makes it item 0, which is the position
            ' ResetMasterCatalogs falls back to when the current folder is missing from the list.
            If (Not Me.MasterCatalogFolder.Equals(String.Empty)) Then
                mvarMasterCatalogs.Add(Me.MasterCatalogFolder)
            End If
            ' Without a stored container, or with an empty one, the list holds at most the current
            ' folder.
            If (mvarItemMasterCatalogs Is Nothing) Then
                Return mvarMasterCatalogs
            End If
            If (mvarItemMasterCatalogs.ChildNodes Is Nothing) Then
                Return mvarMasterCatalogs
            End If
            If (mvarItemMasterCatalogs.ChildNodes.Count <= 0) Then
                Return mvarMasterCatalogs
            End If
            Try
                ' Children are read in document order, so the saved order is kept after the
                ' current folder.
                enumerator = mvarItemMasterCatalogs.ChildNodes.GetEnumerator
                Do While enumerator.MoveNext
                    catalogItem = CType(enumerator.Current, XmlElement)
                    ' The same rule as for repositories applies: the first child must be non-empty
                    ' CDATA, or the entry is skipped. The current folder, already item 0, is not
                    ' listed twice.
                    If (catalogItem.Name.Equals(CP_MASTER_CATALOG) AndAlso ((catalogItem.ChildNodes IsNot Nothing) AndAlso (catalogItem.ChildNodes.Count > 0))) AndAlso (catalogItem.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection)) Then
                        cdata = CType(catalogItem.ChildNodes.Item(0), XmlCDataSection)
                        ' Duplicates are skipped. For example, with current folder "A" and stored
                        ' entries "A", "B", "B", the list becomes "A", "B".
                        If (Not cdata.Value.Equals(String.Empty)) AndAlso Not mvarMasterCatalogs.Contains(cdata.Value) Then
                            mvarMasterCatalogs.Add(cdata.Value)
                        End If
                    End If
                Loop
            Finally
                If TypeOf enumerator Is IDisposable Then
                    TryCast(enumerator, IDisposable).Dispose()
                End If
            End Try
            ' The same cached instance is returned on every call, so callers can edit it before
            ' calling ResetMasterCatalogs to save their changes.
            Return mvarMasterCatalogs
        End Get
    End Property

    ''' <summary>
    ''' Replaces the stored master catalog entries with the cached list, keeps MasterCatalogFolder
    ''' pointing at an entry of that list, and saves the configuration file.
    ''' </summary>
    Public Sub ResetMasterCatalogs()
        Dim enumerator As IEnumerator = Nothing
        ' Captured before the list is written, because the current folder may be replaced further
        ' down when it is not found in the list.
        Dim currentFolder As String = Me.MasterCatalogFolder
        ' The container element is created and attached to the root on first use, so the reader
        ' finds it under the same name next time.
        If (mvarItemMasterCatalogs Is Nothing) Then
            mvarItemMasterCatalogs = mvarConfigurationDocument.CreateElement(CP_MASTER_CATALOGS)
            mvarConfigurationRootNode.AppendChild(mvarItemMasterCatalogs)
            ' This saves the new empty container straight away; the full list is saved again at
            ' the end of the method.
            mvarConfigurationDocument.Save(mvarConfigurationFileName)
        End If
        ' RemoveAll removes the element's child nodes and attributes, so the old entries are
        ' replaced and not merged with the new ones.
        mvarItemMasterCatalogs.RemoveAll()
        ' Tracks whether the current folder is still present while the entries are written.
        Dim fMasterCatalogFolderFound As Boolean = False
        ' mvarMasterCatalogs must already exist, which in this file happens only when the
        ' MasterCatalogs getter is read. With an empty list the container is left empty and
        ' MasterCatalogFolder is not changed.
        If (mvarMasterCatalogs.Count > 0) Then
            Try
                enumerator = mvarMasterCatalogs.GetEnumerator
                Do While enumerator.MoveNext
                    Dim item As String = CStr(enumerator.Current)
                    ' Compares with the folder captured before the loop, so any reassignment below
                    ' cannot affect the check.
                    If (item = currentFolder) Then
                        fMasterCatalogFolderFound = True
                    End If
                    ' Each entry is written as a MasterCatalog element holding a CDATA section,
                    ' the exact shape the MasterCatalogs reader accepts.
                    Dim itemMasterCatalog As XmlElement = mvarConfigurationDocument.CreateElement(CP_MASTER_CATALOG)
                    mvarItemMasterCatalogs.AppendChild(itemMasterCatalog)
                    ' CDATA keeps folder paths as text without escaping them as markup.
                    Dim cdata As XmlCDataSection = mvarConfigurationDocument.CreateCDataSection(item)
                    itemMasterCatalog.AppendChild(cdata)
                Loop
            Finally
                If TypeOf enumerator Is IDisposable Then
                    TryCast(enumerator, IDisposable).Dispose()
                End If
            End Try
            ' If the current folder was removed from the list, the first remaining entry becomes
            ' current. For example, with current "X" and list "A", "B", the saved entries are "A",
            ' "B" and MasterCatalogFolder becomes "A".
            If (Not fMasterCatalogFolderFound) Then
                If (mvarMasterCatalogs.Count > 0) Then
                    Me.MasterCatalogFolder = mvarMasterCatalogs.Item(0)
                Else
                    Me.MasterCatalogFolder = ""
                End If
            End If
        End If
        ' Writes the whole configuration document, including any other pending changes, to the
        ' configuration file path.
        mvarConfigurationDocument.Save(mvarConfigurationFileName)
    End Sub

#End Region

End Class
End Namespace
