' Builds and saves the list of views for one cube. The constructor adds a view for the whole cube
' and one for each non-empty measure group. It then adds every view saved for this server,
' database and cube in an XML file under the user's Personal folder, and restores the saved
' selection by key. Each Xml method loads the file through GetXmlDocument, reaches the cube's
' CubeViews node with m_GetCubeViewsNode (which creates any missing path nodes through m_GetNode),
' changes that node and saves. The file and the in-memory list change separately: XmlUpdateView
' and XmlRemoveView touch only the file and the selection, while Add and Remove touch only the
' list.
Imports System
Imports System.IO
Imports System.Xml
Public Class CubeViews
    Inherits BaseCollectionObject
    ''' <summary>
    ''' Cube whose server display name, database name and caption choose the node path where its
    ''' views are saved.
    ''' </summary>
    Private mvarCube As Cube
    ''' <summary>
    ''' Selected view. It starts as the whole-cube view and changes only through the setter, the
    ''' saved selection in the constructor, or XmlRemoveView removing the selected view.
    ''' </summary>
    Private mvarSelectedView As CubeView
    ''' <summary>
    ''' Full path of the saved-views file. Every read and save in this class uses it, and
    ''' GetXmlDocument creates its folder when it is missing.
    ''' </summary>
    Private mvarFilename As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\GarroTix.CubePlayer.Client\RegisteredCubeViews.spm-cfg"
    Sub New(ByVal Cube As Cube)
        MyBase.New()
        mvarCube = Cube
        ' every cube HAVE a view for each measure group
        Dim NewView As CubeView
        ' The whole-cube view is added before anything else, so at construction it is at index 0,
        ' which XmlRemoveView falls back to.
        NewView = New CubeView(Cube, CubeView.CubeViewTypeEnum.Cube, Cube.Name)
        Dim SelectedView As String = ""
        List.Add(NewView)
        mvarSelectedView = NewView

        ' Only the first measure hierarchy of each measure dimension is scanned: the Exit For
        ' below leaves the hierarchy loop after it, even when it has no measure levels.
        For Each Dimension As Dimension In Cube.Dimensions
            If Dimension.IsMeasureDimension Then
                For Each Heirarchy As Heirarchy In Dimension.Heirarchies
                    If Heirarchy.IsMeasureHierarchy Then
                        For Each Level As Level In Heirarchy.Levels
                            If Level.IsMeasureLevel Then
                                If Level.DefaultMeasureGroups IsNot Nothing AndAlso Level.DefaultMeasureGroups.Count > 0 Then
                                    Dim mg As CPMeasureGroups = Level.DefaultMeasureGroups
                                    For Each Group As CPMeasureGroup In mg
                                        ' A group is skipped when it has no measures or is named
                                        ' "Default Group" in any letter case, because the name is
                                        ' upper-cased before the compare; for example "default
                                        ' group" is skipped too.
                                        If (Group.Measures Is Nothing) OrElse (Group.Measures.Count <= 0) OrElse (Group.Name.ToUpper = "DEFAULT GROUP") Then
                                            'do nothing
                                        Else
                                            NewView = New CubeView(Cube, CubeView.CubeViewTypeEnum.MeasureGroup, Group.Name)
                                            List.Add(NewView)
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        Exit For
                    End If
                Next
            End If
        Next
        ' Saved views are found by walking Root and RegisteredServers, then server, database and
        ' cube elements whose name attribute equals the server display name, database name and
        ' cube caption. Every match at each level is searched.
        If IO.File.Exists(mvarFilename) Then
            Dim Doc As New XmlDocument
            Doc.Load(mvarFilename)
            Dim ServersNode As XmlNode = Doc("Root")("RegisteredServers")
            If ServersNode IsNot Nothing Then
                Dim ServerNode As XmlNode
                Dim xatr As XmlAttribute
                For Each ServerNode In ServersNode.ChildNodes
                    If ServerNode.Attributes("name").Value = Cube.Database.Server.DisplayName Then
                        Dim DatabasesNode = ServerNode("Databases")
                        If DatabasesNode IsNot Nothing Then
                            Dim DatabaseNode As XmlNode
                            For Each DatabaseNode In DatabasesNode.ChildNodes
                                If DatabaseNode.Attributes("name").Value = Cube.Database.Name Then
                                    Dim CubesNode = DatabaseNode("Cubes")
                                    If CubesNode IsNot Nothing Then
                                        Dim CubeNode As XmlNode
                                        For Each CubeNode In CubesNode.ChildNodes
                                            If CubeNode.Attributes("name").Value = Cube.Caption Then
                                                Dim CubeViewsNode As XmlNode = CubeNode("CubeViews")
                                                ' If the Selected attribute is missing,
                                                ' m_GetAttribute adds it only to this loaded
                                                ' document. That document is never saved here, so
                                                ' reading leaves the file unchanged.
                                                xatr = m_GetAttribute(CubeViewsNode, "Selected")
                                                SelectedView = xatr.Value
                                                If CubeViewsNode IsNot Nothing Then
                                                    Dim CubeViewNode As XmlNode
                                                    For Each CubeViewNode In CubeViewsNode.ChildNodes
                                                        ' Each child of the CubeViews node is passed to the
                                                        ' CubeView constructor and appended after the
                                                        ' built-in views.
                                                        List.Add(New CubeView(Cube, CubeViewNode))
                                                    Next
                                                End If

                                            End If
                                        Next
                                    End If


                                End If
                            Next
                        End If
                    End If
                Next
            End If
        End If
        ' The stored key sets the selection only if some view has that key; otherwise the
        ' whole-cube view stays selected.
        If Contains(SelectedView) Then mvarSelectedView = Me(SelectedView)

    End Sub
    Public Function Contains(Item As CubeView) As Boolean
        Return List.Contains(Item)
    End Function
    ''' <summary>
    ''' The key and GUID forms report whether the linear lookups below find a match, while the first
    ''' form checks for the same object.
    ''' </summary>
    Public Function Contains(Key As String) As Boolean
        Return Not m_GetItemByKey(Key) Is Nothing
    End Function
    Public Function Contains(GUID As Guid) As Boolean
        Return Not m_GetItemByGuid(GUID) Is Nothing
    End Function
    Public Property SelectedCubeView As CubeView
        Get
            Return mvarSelectedView
        End Get
        Set(value As CubeView)
            mvarSelectedView = value
        End Set
    End Property
    ''' <summary>
    ''' Linear scan that returns the first view whose Key equals the argument exactly, or Nothing.
    ''' With duplicate keys the earliest view wins.
    ''' </summary>
    Private Function m_GetItemByKey(Key As String) As CubeView
        Dim A As CubeView
        For Each A In List
            If A.Key = Key Then
                Return A
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Same scan as m_GetItemByKey, comparing GUIDs.
    ''' </summary>
    Private Function m_GetItemByGuid(GUID As Guid) As CubeView
        Dim A As CubeView
        For Each A In List
            If A.GUID = GUID Then
                Return A
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The key and GUID indexers return Nothing when nothing matches; the index form leaves range
    ''' checking to the underlying list.
    ''' </summary>
    Default Public ReadOnly Property Item(Key As String) As CubeView
        Get
            Return m_GetItemByKey(Key)
        End Get
    End Property
    Default Public ReadOnly Property Item(GUID As Guid) As CubeView
        Get
            Return m_GetItemByGuid(GUID)
        End Get
    End Property
    Default Public ReadOnly Property Item(Index As Integer) As CubeView
        Get
            Return List.Item(Index)
        End Get
    End Property
    Public Overloads Function Add(ByVal Item As CubeView) As Integer
        Return List.Add(Item)
    End Function
    Public Overloads Sub Remove(ByVal Item As CubeView)
        List.Remove(Item)
    End Sub

    ''' <summary>
    ''' Finds or creates each step from RegisteredServers down to CubeViews, so it returns a node
    ''' every time but may add elements to the document. Those elements reach the file only if the
    ''' caller saves. It needs a DocumentElement, which GetXmlDocument provides for a new file.
    ''' </summary>
    Private Function m_GetCubeViewsNode(ByVal Document As XmlDocument) As XmlNode
        Dim RegisteredServersNode As XmlNode = m_GetNode(Document.DocumentElement, "RegisteredServers", "", "")
        Dim ServerNode = m_GetNode(RegisteredServersNode, "Server", "name", mvarCube.Server.DisplayName)
        Dim DatabasesNode = m_GetNode(ServerNode, "Databases", "", "")
        Dim DatabaseNode = m_GetNode(DatabasesNode, "Database", "name", mvarCube.Database.Name)
        Dim CubesNode = m_GetNode(DatabaseNode, "Cubes", "", "")
        Dim CubeNode = m_GetNode(CubesNode, "Cube", "name", mvarCube.Caption)
        Dim CubeViewsNode = m_GetNode(CubeNode, "CubeViews", "", "")
        Return CubeViewsNode
    End Function
    ''' <summary>
    ''' Returns the first child with this element name and, when AttrbuteName is non-empty, with
    ''' that attribute equal to Attributevalue; otherwise it appends such a child. For example,
    ''' (Cubes, "Cube", "name", "Sales") returns an existing Cube element named Sales or adds one.
    ''' Matching is exact and case-sensitive.
    ''' </summary>
    Private Function m_GetNode(ByVal Parent As XmlNode, ByVal Name As String, ByVal AttrbuteName As String, ByVal Attributevalue As String) As XmlNode
        Dim Child As XmlNode
        For Each Child In Parent.ChildNodes
            If Child.Name = Name Then
                If AttrbuteName = "" Then Return Child
                Dim xatr As XmlAttribute = Child.Attributes(AttrbuteName)
                If Not xatr Is Nothing Then
                    If xatr.Value = Attributevalue Then Return Child
                End If
            End If
        Next
        Child = Parent.OwnerDocument.CreateElement(Name)
        If Not AttrbuteName = "" Then
            Dim xatr As XmlAttribute = Parent.OwnerDocument.CreateAttribute(AttrbuteName)
            xatr.Value = Attributevalue
            Child.Attributes.Append(xatr)
        End If
        Parent.AppendChild(Child)
        Return Child
    End Function
    ''' <summary>
    ''' Returns the named attribute, appending a new one when it is missing, so callers can set
    ''' Value without a null check.
    ''' </summary>
    Private Function m_GetAttribute(ByVal Node As XmlNode, ByVal AttributeName As String) As XmlAttribute
        Dim xatr As XmlAttribute = Node.Attributes(AttributeName)
        If xatr Is Nothing Then
            xatr = Node.OwnerDocument.CreateAttribute(AttributeName)
            Node.Attributes.Append(xatr)
        End If
        Return xatr
    End Function
    ''' <summary>
    ''' Rewrites the node of one view, keyed by its GUID: it sets the name and reorder attributes,
    ''' clears Dimensions and Measures, refills them from the view and saves the file.
    ''' </summary>
    Public Sub XmlUpdateView(View As CubeView)
        Dim Doc As XmlDocument = GetXmlDocument()
        Dim CubeViewsNode As XmlNode = m_GetCubeViewsNode(Doc)
        Dim ViewNode As XmlNode = m_GetNode(CubeViewsNode, "CubeView", "guid", View.GUID.ToString)
        Dim nameatr As XmlAttribute = m_GetAttribute(ViewNode, "name")
        nameatr.Value = View.Name
        Dim reorderatr As XmlAttribute = m_GetAttribute(ViewNode, "reorder")
        reorderatr.Value = View.reorder
        Dim DimensionsNode As XmlNode = m_GetNode(ViewNode, "Dimensions", "", "")
        ' The loop bound is read once, and ChildNodes updates after each removal, so removing
        ' index 0 that many times empties the node; for example 3 children give 3 removals.
        For DN = 1 To DimensionsNode.ChildNodes.Count
            DimensionsNode.RemoveChild(DimensionsNode.ChildNodes(0))
        Next
        For Each dimension As String In View.Dimenions
            ' Because the nodes come from m_GetNode, a dimension name listed twice yields one
            ' Dimension element.
            m_GetNode(DimensionsNode, "Dimension", "name", dimension)
        Next
        Dim MeasuresNode As XmlNode = m_GetNode(ViewNode, "Measures", "", "")
        For MN = 1 To MeasuresNode.ChildNodes.Count
            MeasuresNode.RemoveChild(MeasuresNode.ChildNodes(0))
        Next
        For Each Measure As String In View.Measures
            ' Measures are stored under the attribute Uniquename, one element per distinct value.
            m_GetNode(MeasuresNode, "Measure", "Uniquename", Measure)
        Next
        Doc.Save(mvarFilename)
    End Sub
    Public Sub XmlRemoveView(View As CubeView)
        Dim Doc As XmlDocument = GetXmlDocument()
        Dim CubeViewsNode As XmlNode = m_GetCubeViewsNode(Doc)
        ' A view with no saved node gets one created and then removed at once, so the save still
        ' succeeds.
        Dim ViewNode As XmlNode = m_GetNode(CubeViewsNode, "CubeView", "guid", View.GUID.ToString)
        CubeViewsNode.RemoveChild(ViewNode)
        ' Removing the selected view moves the selection to the first view in the list; the
        ' Selected attribute in the file is not changed here.
        If View Is SelectedCubeView Then mvarSelectedView = List(0)
        Doc.Save(mvarFilename)
    End Sub

    ''' <summary>
    ''' Stores the view's Key in the Selected attribute, which the constructor reads back and looks
    ''' up by key on the next load. The in-memory selection is not changed.
    ''' </summary>
    Public Sub XmlSetDefaultView(View As CubeView)
        Dim Doc As XmlDocument = GetXmlDocument()
        Dim CubeViewsNode As XmlNode = m_GetCubeViewsNode(Doc)
        Dim SelectedViewAtr As XmlAttribute = m_GetAttribute(CubeViewsNode, "Selected")
        SelectedViewAtr.Value = View.Key
        Doc.Save(mvarFilename)
    End Sub

    ''' <summary>
    ''' Loads the file if it exists. Otherwise it returns an unsaved new document with a 1.0
    ''' declaration naming Windows-1250 and an empty Root element, and creates the folder first so a
    ''' later Save can write there.
    ''' </summary>
    Public Function GetXmlDocument() As XmlDocument
        Dim FI As New FileInfo(mvarFilename)
        Dim Doc As New XmlDocument
        If FI.Exists Then
            Doc.Load(FI.FullName)
        Else
            If Not FI.Directory.Exists Then System.IO.Directory.CreateDirectory(FI.Directory.FullName)
            Dim xmlDclr As XmlDeclaration = Doc.CreateXmlDeclaration("1.0", "Windows-1250", String.Empty)
            Doc.AppendChild(xmlDclr)
            Dim FirstElement As XmlNode = Doc.CreateElement("Root")
            Doc.AppendChild(FirstElement)
        End If

        Return Doc


    End Function
End Class
