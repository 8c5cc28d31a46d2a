' Loads a dyndoc-cfg XML file that bundles designer queries, editor queries and dashboards under
' one QueryDynamicDocument root, and can unpack that file into a new Solution on disk. A
' constructor finds the file in one of two ways: from a client element's name and location
' attributes, or from a direct path. InitialiseDocument then loads the file, rewrites an older
' Documents section into a Dashboards section in memory, and caches the Designers, Editors and
' Dashboards elements. Reading the Solution property creates one folder per section, writes each
' child element out as its own cfg file, and registers the resulting objects with a freshly
' registered solution. The Register, UnRegister, Rename and ChangeConnection methods edit the
' cached section elements and persist through SaveDocument, so they depend on initialisation
' having found those sections.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports GarroTix.Utility
Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Public Class QueryDynamicDocument
    Inherits BaseObject

    'The parent Client object of the QueryDynamicDocument object
    Private mvarClient As Client


    'The Parent Project object of the QueryDynamicDocument object
    Private mvarProject As Project


    'The solution that this QueryDynamicDocument is registered with 
    Private mvarSolution As Solution


    ''' <summary>
    ''' Holds the whole parsed cfg file. Every element this class creates is made from this document
    ''' so it can be inserted into its tree, and SaveDocument writes it back to ItemFile.
    ''' </summary>
    Private mvarQueryDocument As Garrotix.Orion.Core.CubePlayerXmlDocument
    ''' <summary>
    ''' First QueryDynamicDocument element in the loaded file. The conversion step replaces its
    ''' Documents child, and GetOuterXML and GetInnerXML read from it.
    ''' </summary>
    Private mvarItemRoot As XmlElement
    Private mvarClientElement As XmlElement
    ''' <summary>
    ''' Section elements cached during initialisation. All three must be found for the document to
    ''' count as valid, and the editing methods append, remove or rewrite their children directly.
    ''' </summary>
    Private mvarDesignersElement As XmlElement
    Private mvarEditorsElement As XmlElement
    Private mvarDashboardsElement As XmlElement
    Private mvarIsTempDocument As Boolean
    Private mvarType As DynamicDocumentType


    ''' <summary>
    ''' Base constructor shared by the other two: records the owning client and project and defaults
    ''' to a non-temporary Registered document. It loads nothing by itself.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client, ByRef MyProject As Project)
        mvarObjectType = ObjectTypeEnum.StaticReport
        mvarClient = MyClient
        mvarProject = MyProject
        mvarIsTempDocument = False
        mvarType = DynamicDocumentType.Registered
    End Sub


    ''' <summary>
    ''' Builds the document from an element that describes it inside the client's configuration. The
    ''' element is kept and the file loaded only when ValidateDynamicDocumentElement accepts the
    ''' element and finds the cfg file; otherwise the object exists but none of its sections are
    ''' set.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client, ByRef MyProject As Project, ByVal MyClientElement As XmlElement)
        Me.New(MyClient, MyProject)
        If (Me.ValidateDynamicDocumentElement(MyClientElement) = True) Then
            mvarClientElement = MyClientElement
            Me.InitialiseDocument()
        End If
    End Sub


    ''' <summary>
    ''' Builds the document straight from a cfg file path. The name is the file name without its
    ''' extension and the location is its folder, so C:\Docs\Sales.dyndoc-cfg gives name Sales and
    ''' location C:\Docs.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client, ByRef MyProject As Project, ByVal MyItemFile As String)
        Me.New(MyClient, MyProject)

        Dim MyFileInfo As New FileInfo(MyItemFile)
        If (MyFileInfo.Exists = True) Then
            mvarItemFile = MyItemFile
            mvarItemLocation = MyFileInfo.DirectoryName
            mvarItemName = MyFileInfo.Name.Remove(MyFileInfo.Name.Length - MyFileInfo.Extension.Length)
        End If

        'Validate that we have all the required information and the file exists
        If (mvarItemFile = "") Then
            Exit Sub
        End If
        If (mvarItemLocation = "") Then
            Exit Sub
        End If

        'Proceed with document initialisation
        Me.InitialiseDocument()
    End Sub


    ''' <summary>
    ''' Reads the name, description and location attributes into the item fields and derives the cfg
    ''' path from them. The element must be named QueryDynamicDocument, carry at least one
    ''' attribute, and end up with a non-blank name and location. When the derived file does not
    ''' exist, the function reaches its end without a Return and so yields False, the Boolean
    ''' default.
    ''' </summary>
    Private Function ValidateDynamicDocumentElement(ByVal MyNode As XmlElement) As Boolean
        'Check if the node is a valid Query Document node
        If (MyNode.Name <> "QueryDynamicDocument") Then
            Return (False)
        End If
        If (MyNode.Attributes.Count <= 0) Then
            Return (False)
        End If

        'Read Attributes of the item 
        For Each MyAttribute As XmlAttribute In MyNode.Attributes
            Select Case MyAttribute.Name
                ' Attributes other than these three are ignored.
                Case "name" : mvarItemName = MyAttribute.Value
                Case "description" : mvarItemDescription = MyAttribute.Value
                Case "location" : mvarItemLocation = MyAttribute.Value
            End Select
        Next

        If (mvarItemName.Trim.Equals("") = True) Then
            Return (False)
        End If
        If (mvarItemLocation.Trim.Equals("") = True) Then
            Return (False)
        End If

        'See if the file exists in that location
        mvarItemFile = mvarItemLocation & "\" & mvarItemName & ".dyndoc-cfg"
        Dim MyFileInfo As New FileInfo(mvarItemFile)
        If (MyFileInfo.Exists = True) Then
            Return (True)
        End If
    End Function


    ''' <summary>
    ''' Loads ItemFile and marks the document valid only when a QueryDynamicDocument element with
    ''' Designers, Editors and Dashboards children is found. IsValidDocument is cleared first, so
    ''' any early exit or exception leaves it False. Load or parse failures are reported through Msg
    ''' rather than thrown.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            mvarIsValidDocument = False
            mvarQueryDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument
            mvarQueryDocument.Load(mvarItemFile)

            ' Searches the whole tree by tag name, so the QueryDynamicDocument element need not be
            ' the document element; only the first match is used.
            Dim MyElements As XmlNodeList = mvarQueryDocument.GetElementsByTagName("QueryDynamicDocument")
            If (MyElements.Count <= 0) Then
                Exit Sub
            End If

            Dim MyNode As XmlNode = MyElements.Item(0)
            If (MyNode.Name <> "QueryDynamicDocument") Then
                Exit Sub
            End If
            mvarItemRoot = MyNode
            If (mvarItemRoot.ChildNodes.Count <= 0) Then
                Exit Sub
            End If

            ' The conversion must run before the section scan below, because it replaces the
            ' Documents element with a Dashboards element that the scan then picks up. The change
            ' is made only in memory and reaches the file the next time SaveDocument runs.
            If (mvarItemRoot.SelectSingleNode("Documents") IsNot Nothing) Then
                'this a pre 2.0 dyndoc-cfg file
                'which contains the dashboards in a section called 'documents'
                'this section needs to be converted to 'dashboards'
                Me.ConvertDocumentXmlTreeToDashboardXmlTree()
            End If

            Dim MyElement As XmlElement
            ' Each child is cast to XmlElement, so a comment or text node directly under the root
            ' raises an exception that the Catch reports. If a section name appears more than
            ' once, the last one wins.
            For Each MyElement In MyNode.ChildNodes
                Select Case MyElement.Name
                    Case "Designers" : mvarDesignersElement = MyElement
                    Case "Editors" : mvarEditorsElement = MyElement
                    Case "Dashboards" : mvarDashboardsElement = MyElement
                End Select
            Next

            If (mvarDesignersElement Is Nothing) Then Exit Sub
            If (mvarEditorsElement Is Nothing) Then Exit Sub
            If (mvarDashboardsElement Is Nothing) Then Exit Sub

            mvarIsValidDocument = True
        Catch ex As Exception
            Msg(ex, Me, Nothing, MsgType.ErrorReadingFile, mvarItemFile)
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds an old-style Documents section as a Dashboards section. Each QueryDocument child
    ''' becomes a QueryDashBoard through the helper below, and ReplaceChild puts the new section at
    ''' the old one's position among the root's children. Children of Documents with other names are
    ''' not carried over.
    ''' </summary>
    Private Sub ConvertDocumentXmlTreeToDashboardXmlTree()
        Dim sourceRootXmlElement As XmlElement = DirectCast(Me.mvarItemRoot.SelectSingleNode("Documents"), XmlElement)
        Dim targetRootXmlElement As XmlElement = Me.mvarQueryDocument.CreateElement("Dashboards")

        For Each sourceXmlNode As XmlNode In sourceRootXmlElement.SelectNodes("QueryDocument")
            Dim sourceXmlElement As XmlElement = DirectCast(sourceXmlNode, XmlElement)
            Dim targetXmlElement As XmlElement = Me.ConvertDocumentXmlElementToDashboardXmlElement(sourceXmlElement)
            targetRootXmlElement.AppendChild(targetXmlElement)
        Next

        Me.mvarItemRoot.ReplaceChild(targetRootXmlElement, sourceRootXmlElement)
    End Sub


    ''' <summary>
    ''' Turns one QueryDocument into a QueryDashBoard. Its attributes are moved, not copied, in
    ''' their original order. An empty location attribute is then inserted as the second attribute,
    ''' and a QueryDashBoardGroups child is filled with the converted groups. Any other child
    ''' elements of the source stay behind with the discarded Documents element.
    ''' </summary>
    Private Function ConvertDocumentXmlElementToDashboardXmlElement(ByRef documentXmlElement As XmlElement) As XmlElement
        Dim targetXmlElement As XmlElement = Me.mvarQueryDocument.CreateElement("QueryDashBoard")
        Dim targetDashboardGroupsXmlElement As XmlElement = Me.mvarQueryDocument.CreateElement("QueryDashBoardGroups")

        ' RemoveAt(0) detaches and returns the first attribute, so the source collection shrinks
        ' until it is empty and the target receives every attribute in the original order.
        While documentXmlElement.Attributes.Count > 0
            Dim documentAttribute As XmlAttribute = documentXmlElement.Attributes.RemoveAt(0)
            targetXmlElement.Attributes.Append(documentAttribute)
        End While

        Dim locationDashboardGroupAttibute As XmlAttribute = Me.mvarQueryDocument.CreateAttribute("location")
        ' After the move, index 1 is the second of the original attributes, so inserting before it
        ' places location right after the first: attributes a, b, c become a, location, b, c.
        Dim domainDashboardGroupAttibute As XmlAttribute = targetXmlElement.Attributes(1)
        targetXmlElement.Attributes.InsertBefore(locationDashboardGroupAttibute, domainDashboardGroupAttibute)

        targetXmlElement.AppendChild(targetDashboardGroupsXmlElement)

        ' SelectNodes takes a relative path, so only groups directly under a QueryDocumentGroups
        ' child of this element are found.
        For Each sourceXmlNode As XmlNode In documentXmlElement.SelectNodes("QueryDocumentGroups/QueryDocumentGroup")
            Dim sourceXmlElement As XmlElement = DirectCast(sourceXmlNode, XmlElement)
            Dim targetXmlElement2 As XmlElement = Me.ConvertDocumentGroupXmlElementToDashboardGroupXmlElement(sourceXmlElement)
            targetDashboardGroupsXmlElement.AppendChild(targetXmlElement2)
        Next

        Return (targetXmlElement)
    End Function


    ''' <summary>
    ''' Same pattern one level down. A QueryDocumentGroup becomes a QueryDashBoardGroup with its
    ''' attributes moved over in order, plus a QueryDashBoardPanels child holding each converted
    ''' QueryDocumentPanels/QueryDocumentPanel.
    ''' </summary>
    Private Function ConvertDocumentGroupXmlElementToDashboardGroupXmlElement(ByRef documentGroupXmlElement As XmlElement) As XmlElement
        Dim targetDashboardGroupXmlElement As XmlElement = Me.mvarQueryDocument.CreateElement("QueryDashBoardGroup")
        Dim targetDashboardPanelsXmlElement As XmlElement = Me.mvarQueryDocument.CreateElement("QueryDashBoardPanels")

        While documentGroupXmlElement.Attributes.Count > 0
            Dim documentGroupAttribute As XmlAttribute = documentGroupXmlElement.Attributes.RemoveAt(0)
            targetDashboardGroupXmlElement.Attributes.Append(documentGroupAttribute)
        End While
        targetDashboardGroupXmlElement.AppendChild(targetDashboardPanelsXmlElement)

        For Each sourceXmlNode As XmlNode In documentGroupXmlElement.SelectNodes("QueryDocumentPanels/QueryDocumentPanel")
            Dim sourceXmlElement As XmlElement = DirectCast(sourceXmlNode, XmlElement)
            Dim targetDashboardPanelXmlElement As XmlElement = Me.ConvertDocumentPanelXmlElementToDashboardPanelXmlElement(sourceXmlElement)
            targetDashboardPanelsXmlElement.AppendChild(targetDashboardPanelXmlElement)
        Next

        Return (targetDashboardGroupXmlElement)
    End Function


    ''' <summary>
    ''' Innermost step: a QueryDocumentPanel becomes a QueryDashBoardPanel. Unlike the outer levels,
    ''' it moves every child node as well as every attribute, so the panel content is kept as is.
    ''' </summary>
    Private Function ConvertDocumentPanelXmlElementToDashboardPanelXmlElement(ByVal documentPanelXmlElement As XmlElement) As XmlElement
        Dim targetDashboardPanelXmlElement As XmlElement = Me.mvarQueryDocument.CreateElement("QueryDashBoardPanel")

        While documentPanelXmlElement.Attributes.Count > 0
            Dim documentPanelAttribute As XmlAttribute = documentPanelXmlElement.Attributes.RemoveAt(0)
            targetDashboardPanelXmlElement.Attributes.Append(documentPanelAttribute)
        End While

        While documentPanelXmlElement.ChildNodes.Count > 0
            ' The loop always takes index 0 because the collection shrinks as each node is
            ' detached and moved to the target.
            Dim childXmlNode As XmlNode = documentPanelXmlElement.ChildNodes(0)
            documentPanelXmlElement.RemoveChild(childXmlNode)
            targetDashboardPanelXmlElement.AppendChild(childXmlNode)
        End While

        Return (targetDashboardPanelXmlElement)
    End Function


    ''' <summary>
    ''' Writes one section child out as a standalone file by parsing its outer XML into a fresh
    ''' document and saving it to the given path. Any parse or I/O failure returns False, and the
    ''' caller then skips registering that item.
    ''' </summary>
    Private Function CreateQueryFile(ByVal myFileName As String, ByVal MyInnerXML As String) As Boolean
        Try
            Dim MyQueryDocument As New Garrotix.Orion.Core.CubePlayerXmlDocument
            MyQueryDocument.LoadXml(MyInnerXML)
            MyQueryDocument.Save(myFileName)
            Return (True)
        Catch ex As Exception
            Return (False)
        End Try
    End Function


    ''' <summary>
    ''' Checks that a built file path stays inside the folder after full path resolution. The folder
    ''' path is given exactly one trailing separator, so a sibling such as Designers2 is not
    ''' accepted as being inside Designers, and the comparison ignores case. A query name like ..\x
    ''' resolves to the parent folder and fails the check. Any path error returns False.
    ''' </summary>
    Private Function IsFileInFolder(ByVal MyFolder As DirectoryInfo, ByVal MyFile As String) As Boolean
        Try
            Dim MyFolderPath As String = Path.GetFullPath(MyFolder.FullName).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim MyFilePath As String = Path.GetFullPath(MyFile)
            Return (MyFilePath.StartsWith(MyFolderPath, StringComparison.OrdinalIgnoreCase))
        Catch ex As Exception
            Return (False)
        End Try
    End Function


    ''' <summary>
    ''' The first successful read builds the solution and caches it in mvarSolution, and later reads
    ''' return the cache. It returns Nothing when the document is invalid, when the project or its
    ''' solution list is missing, when a solution with the same name already exists, when project
    ''' registration fails, or when any step throws. Each failure after creation clears the cache,
    ''' so the next read tries again.
    ''' </summary>
    Public ReadOnly Property Solution() As Solution
        'This property exposes the solution object that this dynamic query document 
        'is presented with.  That solution is a dynamic query document solution
        Get
            'First see if we already have a solution object that we can return
            If (mvarSolution IsNot Nothing) Then
                Return (mvarSolution)
            End If

            If (Me.IsValidDocument = False) Then Return (Nothing)

            If (Me.Project Is Nothing) Then Return (Nothing)
            If (Me.Project.Solutions Is Nothing) Then Return (Nothing)

            'Before we create the solution lets check if it already exists.  If it is there then
            'there is no point creating it again so just exit the procedure
            If (Me.Project.Solutions.Count > 0) Then
                For MyCount As Integer = 0 To Me.Project.Solutions.Count - 1
                    ' A name clash, compared ignoring case, returns Nothing without building or
                    ' caching anything, so every later read repeats this check and keeps returning
                    ' Nothing.
                    If (Me.Project.Solutions.Item(MyCount).ItemName.ToUpper.Equals(Me.ItemName.ToUpper) = True) Then
                        Return Nothing
                    End If
                Next
            End If

            Try
                'Create a new solution for the query
                mvarSolution = New Solution(Me.Project)
                ' The target folder is ItemLocation\ItemName. An existing folder of that name is
                ' deleted with all its contents before being recreated, so files unpacked there
                ' earlier are lost. Three subfolders then receive the designer, editor and
                ' dashboard files.
                Dim ItemFolderNode As DirectoryInfo = New DirectoryInfo(Me.ItemLocation & "\" & Me.ItemName)
                If (ItemFolderNode.Exists = True) Then
                    ItemFolderNode.Delete(True)
                End If
                ItemFolderNode.Create()
                Dim DesignersFolderNode As DirectoryInfo = ItemFolderNode.CreateSubdirectory("Designers")
                Dim editorsFolderNode As DirectoryInfo = ItemFolderNode.CreateSubdirectory("Editors")
                Dim documentsFolderNode As DirectoryInfo = ItemFolderNode.CreateSubdirectory("Dashboards")

                'Assign values to the solution and its queries
                mvarSolution.ItemName = Me.ItemName
                mvarSolution.ItemDescription = Me.ItemDescription
                mvarSolution.DisplayName = Me.ItemName
                mvarSolution.ServerName = ""
                mvarSolution.DatabaseName = ""
                mvarSolution.CubeName = ""
                mvarSolution.ItemOriginalLocation = Me.ItemOriginalLocation
                mvarSolution.ItemOriginalFile = Me.ItemOriginalFile
                mvarSolution.ItemOriginalName = Me.ItemOriginalName
                Dim MyErrorInfo As VirtualErrorInfoBase = Nothing

                'Register the solution with the project
                If (Me.Project.RegisterSolution(mvarSolution, MyErrorInfo) = True) Then
                    mvarSolution.IsDynamicDocumentSolution = True

                    'Create and regsiter queries from the desinger files
                    If (mvarDesignersElement.ChildNodes.Count > 0) Then
                        For Each MyNode As XmlElement In mvarDesignersElement.ChildNodes
                            If (MyNode.Name.Equals("QueryDesigner") = True) Then
                                If (MyNode.Attributes.Count > 0) Then
                                    Dim MyQueryName As String = ""
                                    For Each MyAttrib As XmlAttribute In MyNode.Attributes
                                        If (MyAttrib.Name = "name") Then
                                            MyQueryName = MyAttrib.Value
                                        End If
                                    Next

                                    If (MyQueryName <> "") Then
                                        Dim MyFile As String = DesignersFolderNode.FullName & "\"
                                        MyFile = MyFile & MyQueryName
                                        MyFile = MyFile & ".designer-cfg"
                                        ' IsFileInFolder is tested first and AndAlso
                                        ' short-circuits, so a name that escapes the folder never
                                        ' reaches CreateQueryFile.
                                        If (IsFileInFolder(DesignersFolderNode, MyFile) = True) AndAlso (CreateQueryFile(MyFile, MyNode.OuterXml) = True) Then
                                            'Register this query with the solution
                                            Dim MyQueryModeller As New QueryDesigner(mvarSolution, MyFile)
                                            If (MyQueryModeller.IsValidDocument = True) Then
                                                If (mvarSolution.RegisterDesignerQuery(MyQueryModeller, MyErrorInfo) = True) Then
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                    'Create and regsiter queries from the editor files
                    If (mvarEditorsElement.ChildNodes.Count > 0) Then
                        ' Editors follow the same steps with .editor-cfg files. Each editor is
                        ' also given the solution's original name, location and file before its
                        ' validity is checked.
                        For Each MyNode As XmlElement In mvarEditorsElement.ChildNodes
                            If (MyNode.Name.Equals("QueryEditor") = True) Then
                                If (MyNode.Attributes.Count > 0) Then
                                    Dim MyQueryName As String = ""
                                    For Each MyAttrib As XmlAttribute In MyNode.Attributes
                                        If (MyAttrib.Name = "name") Then
                                            MyQueryName = MyAttrib.Value
                                        End If
                                    Next

                                    If (MyQueryName <> "") Then
                                        Dim MyFile As String = editorsFolderNode.FullName & "\"
                                        MyFile = MyFile & MyQueryName
                                        MyFile = MyFile & ".editor-cfg"
                                        If (IsFileInFolder(editorsFolderNode, MyFile) = True) AndAlso (CreateQueryFile(MyFile, MyNode.OuterXml) = True) Then
                                            'Register this query with the solution
                                            Dim MyQuery As New QueryEditor(mvarSolution, MyFile)
                                            MyQuery.ItemOriginalName = mvarSolution.ItemOriginalName
                                            MyQuery.ItemOriginalLocation = mvarSolution.ItemOriginalLocation
                                            MyQuery.ItemOriginalFile = mvarSolution.ItemOriginalFile
                                            If (MyQuery.IsValidDocument = True) Then
                                                If (mvarSolution.RegisterEditorQuery(MyQuery, MyErrorInfo) = True) Then
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                    'Create and regsiter dashboards from the dasboards files
                    If (mvarDashboardsElement.ChildNodes.Count > 0) Then
                        ' Dashboards are written as .dashboard-cfg files and are built from the
                        ' client rather than the solution, then added to the solution when valid.
                        For Each MyNode As XmlElement In mvarDashboardsElement.ChildNodes
                            If (MyNode.Name.Equals("QueryDashBoard") = True) Then
                                If (MyNode.Attributes.Count > 0) Then
                                    Dim MyQueryName As String = ""
                                    For Each MyAttrib As XmlAttribute In MyNode.Attributes
                                        If (MyAttrib.Name = "name") Then
                                            MyQueryName = MyAttrib.Value
                                        End If
                                    Next

                                    If (MyQueryName <> "") Then
                                        Dim MyFile As String = documentsFolderNode.FullName & "\"
                                        MyFile = MyFile & MyQueryName
                                        MyFile = MyFile & ".dashboard-cfg"
                                        If (IsFileInFolder(documentsFolderNode, MyFile) = True) AndAlso (CreateQueryFile(MyFile, MyNode.OuterXml) = True) Then
                                            'Register this query with the solution
                                            Dim MyQuery As New QueryDashBoard(Me.Client, MyFile, True)
                                            If (MyQuery.IsValidDocument = True) Then
                                                mvarSolution.RegisterQueryDashboard(MyQuery)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Else
                    ' Registration was refused, so the unregistered solution is dropped; the
                    ' folders just created stay on disk.
                    mvarSolution = Nothing
                    Return Nothing
                End If
                Return (mvarSolution)

            Catch ex As Exception
                'drop the partly built solution when an error occurs
                mvarSolution = Nothing
            End Try
            Return Nothing
        End Get
    End Property


    Public ReadOnly Property Project() As Project
        Get
            Return (mvarProject)
        End Get
    End Property
#Region " Root Properties of this object "

    Public ReadOnly Property Client() As Client
        Get
            Return (mvarClient)
        End Get
    End Property

    Public ReadOnly Property QueryDocument() As Garrotix.Orion.Core.CubePlayerXmlDocument
        Get
            Return (mvarQueryDocument)
        End Get
    End Property

    Public Property IsTempDocument() As Boolean
        Get
            Return (mvarIsTempDocument)
        End Get
        Set(ByVal value As Boolean)
            mvarIsTempDocument = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Type() As DynamicDocumentType
        Get
            Return (mvarType)
        End Get
        Set(ByVal value As DynamicDocumentType)
            mvarType = value
        End Set
    End Property

#End Region


    Public ReadOnly Property EditorsElement() As XmlElement
        Get
            Return (mvarEditorsElement)
        End Get
    End Property


    ''' <summary>
    ''' Despite its name, this exposes the Dashboards section element. For an older file, that is
    ''' the element that replaced Documents during loading.
    ''' </summary>
    Public ReadOnly Property DocumentsElement() As XmlElement
        Get
            Return (mvarDashboardsElement)
        End Get
    End Property


    ''' <summary>
    ''' Element from the client configuration this document was built from. The element constructor
    ''' sets it only after validation succeeds.
    ''' </summary>
    Friend Property ClientElement() As XmlElement
        Get
            Return (mvarClientElement)
        End Get
        Set(ByVal value As XmlElement)
            mvarClientElement = value
        End Set
    End Property


    ''' <summary>
    ''' Adds a QueryDesigner element for the given designer to the Designers section and saves the
    ''' file. It fails in four cases: the designer has no root, the section was never found, the
    ''' designer's outer XML is empty, or a QueryDesigner already uses the same name ignoring case,
    ''' as when an existing Sales blocks a new SALES. The new element gets a name attribute plus the
    ''' designer's inner XML, and the method returns the result of SaveDocument.
    ''' </summary>
    Public Function RegisterDesignerQuery(ByRef MyQueryDesigner As QueryDesigner, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        'Check if we have a valid container to put the solution into 
        If (MyQueryDesigner.ItemRoot Is Nothing) Then
            Return (False)
        End If

        'Check if the solution document was properly loaded
        If (mvarDesignersElement Is Nothing) Then
            Return (False)
        End If

        'Check if we get the designer file properly
        Dim MyInnerXML As String = ""
        Dim MyOuterXML As String = MyQueryDesigner.GetOuterXML()
        If (MyOuterXML = "") Then
            Return (False)
        End If

        Try
            ' Every existing QueryDesigner is scanned before anything is created, so a rejected
            ' duplicate leaves the document unchanged.
            If (mvarDesignersElement.ChildNodes.Count > 0) Then
                For Each MyNode As XmlElement In mvarDesignersElement.ChildNodes
                    If (MyNode.Name = "QueryDesigner") Then
                        If (MyNode.Attributes.Count > 0) Then
                            Dim MyQueryName As String = ""
                            For Each MyAttrib As XmlAttribute In MyNode.Attributes
                                If (MyAttrib.Name = "name") Then
                                    MyQueryName = MyAttrib.Value
                                    If (MyQueryName.ToUpper.Equals(MyQueryDesigner.ItemName.ToUpper) = True) Then
                                        Return (False)
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            'First generate the inner XML for the designer  query
            MyInnerXML = MyQueryDesigner.GetInnerXML()

            'Create the dynamic query designer node
            Dim NewElement As XmlElement
            NewElement = Me.QueryDocument.CreateElement("QueryDesigner")
            NewElement.SetAttribute("name", MyQueryDesigner.ItemName)
            NewElement.InnerXml = MyInnerXML

            'Update document with the new node
            mvarDesignersElement.AppendChild(NewElement)

            'Save the design file
            Return (Me.SaveDocument())
        Catch ex As Exception
        End Try
        Return (False)
    End Function


    ''' <summary>
    ''' Editor counterpart of RegisterDesignerQuery. It makes the same checks, including the
    ''' case-insensitive duplicate test, adds a QueryEditor element to the Editors section and
    ''' returns the save result.
    ''' </summary>
    Public Function RegisterEditorQuery(ByRef MyQueryEditor As QueryEditor, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        'Check if we have a valid container to put the solution into 
        If (MyQueryEditor.ItemRoot Is Nothing) Then
            Return (False)
        End If

        'Check if the solution document was properly loaded
        If (mvarEditorsElement Is Nothing) Then
            Return (False)
        End If

        'Check if we get the editor file properly
        Dim MyInnerXML As String = ""
        Dim MyOuterXML As String = MyQueryEditor.GetOuterXML()
        If (MyOuterXML = "") Then
            Return (False)
        End If

        Try
            If (mvarEditorsElement.ChildNodes.Count > 0) Then
                For Each MyNode As XmlElement In mvarEditorsElement.ChildNodes
                    If (MyNode.Name = "QueryEditor") Then
                        If (MyNode.Attributes.Count > 0) Then
                            Dim MyQueryName As String = ""
                            For Each MyAttrib As XmlAttribute In MyNode.Attributes
                                If (MyAttrib.Name = "name") Then
                                    MyQueryName = MyAttrib.Value
                                    If (MyQueryName.ToUpper.Equals(MyQueryEditor.ItemName.ToUpper) = True) Then
                                        Return (False)
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            'First generate the inner XML for the editor query
            MyInnerXML = MyQueryEditor.GetInnerXML()

            'Create the dynamic query editor node
            Dim NewElement As XmlElement
            NewElement = Me.QueryDocument.CreateElement("QueryEditor")
            NewElement.SetAttribute("name", MyQueryEditor.ItemName)
            NewElement.InnerXml = MyInnerXML

            'Update document with the new node
            mvarEditorsElement.AppendChild(NewElement)

            'Save the design file
            Return (Me.SaveDocument())
        Catch ex As Exception
        End Try
        Return (False)
    End Function


    ''' <summary>
    ''' Removes the first QueryDesigner element whose name matches the designer's ItemName, ignoring
    ''' case, and saves. It returns False when the section is missing or no match exists; once a
    ''' node is removed it returns True whatever the save outcome.
    ''' </summary>
    Public Function UnRegisterDesignerQuery(ByVal MyQueryDesigner As QueryDesigner, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        'Check if the solution document was properly loaded
        If (mvarDesignersElement Is Nothing) Then
            Return (False)
        End If

        Try
            'Lets get all our queries and see if we have one that has the same name
            Dim MyResult As Boolean = False
            Dim FoundNode As XmlElement = Nothing
            If (mvarDesignersElement.ChildNodes.Count > 0) Then
                ' FoundNode is declared outside the loop, so after Exit For it still refers to the
                ' matched element. If the loop runs to the end it refers to the last child
                ' instead, which is why MyResult, not FoundNode, decides whether anything is
                ' removed.
                For Each FoundNode In mvarDesignersElement.ChildNodes
                    If (FoundNode.Name = "QueryDesigner") Then
                        If (FoundNode.Attributes.Count > 0) Then
                            Dim MyQueryName As String = ""
                            For Each MyAttrib As XmlAttribute In FoundNode.Attributes
                                If (MyAttrib.Name = "name") Then
                                    MyQueryName = MyAttrib.Value
                                    If (MyQueryName.ToUpper.Equals(MyQueryDesigner.ItemName.ToUpper) = True) Then
                                        MyResult = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                    If (MyResult = True) Then
                        'we found the node 
                        Exit For
                    End If
                Next
            End If

            'If we could not find the node then exit the procedure alrigt
            If (MyResult = False) Then
                Return (False)
            End If

            'If we did not find the node just exit the procedure
            If (FoundNode Is Nothing) Then
                Return (False)
            End If

            'Remove the node that we found
            mvarDesignersElement.RemoveChild(FoundNode)

            'Save the data
            Me.SaveDocument()
            Return (True)

        Catch ex As Exception
        End Try
        Return (False)
    End Function


    ''' <summary>
    ''' Editor counterpart of UnRegisterDesignerQuery, with the same first-match, case-insensitive
    ''' search over QueryEditor elements and the same return rules.
    ''' </summary>
    Public Function UnRegisterEditorQuery(ByVal MyQueryEditor As QueryEditor, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        'Check if the solution document was properly loaded
        If (mvarEditorsElement Is Nothing) Then
            Return (False)
        End If

        Try
            'Lets get all our queries and see if we have one that has the same name
            Dim MyResult As Boolean = False
            Dim FoundNode As XmlElement = Nothing
            If (mvarEditorsElement.ChildNodes.Count > 0) Then
                For Each FoundNode In mvarEditorsElement.ChildNodes
                    If (FoundNode.Name = "QueryEditor") Then
                        If (FoundNode.Attributes.Count > 0) Then
                            Dim MyQueryName As String = ""
                            For Each MyAttrib As XmlAttribute In FoundNode.Attributes
                                If (MyAttrib.Name = "name") Then
                                    MyQueryName = MyAttrib.Value
                                    If (MyQueryName.ToUpper.Equals(MyQueryEditor.ItemName.ToUpper) = True) Then
                                        MyResult = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                    If (MyResult = True) Then
                        'we found the node 
                        Exit For
                    End If
                Next
            End If

            'If we could not find the node then exit the procedure alrigt
            If (MyResult = False) Then
                Return (False)
            End If

            'If we did not find the node just exit the procedure
            If (FoundNode Is Nothing) Then
                Return (False)
            End If

            'Remove the node that the we found
            mvarEditorsElement.RemoveChild(FoundNode)

            'Save the data
            Me.SaveDocument()
            Return (True)

        Catch ex As Exception
        End Try
        Return (False)
    End Function


    ''' <summary>
    ''' Changes the name attribute of the first QueryDesigner element that matches the designer's
    ''' current ItemName, ignoring case, then saves. A new name that differs only in case, such as
    ''' Sales to SALES, returns True at once without touching the document. The designer object's
    ''' own ItemName is not changed here.
    ''' </summary>
    Public Function RenameDesignerQuery(ByRef MyQueryDesigner As QueryDesigner, ByVal MyNewName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        'If the old name the same as the new name just exit succesfully
        If (MyQueryDesigner.ItemName.ToUpper.Equals(MyNewName.ToUpper) = True) Then
            Return (True)
        End If

        'Check if the solution document was properly loaded
        If (mvarDesignersElement Is Nothing) Then
            Return (False)
        End If

        Try
            'Lets get all our queries and rename the query when we find it
            Dim MyResult As Boolean = False
            If (mvarDesignersElement.ChildNodes.Count > 0) Then
                For Each MyNode As XmlElement In mvarDesignersElement.ChildNodes
                    If (MyNode.Name = "QueryDesigner") Then
                        If (MyNode.Attributes.Count > 0) Then
                            Dim MyQueryName As String = ""
                            For Each MyAttrib As XmlAttribute In MyNode.Attributes
                                If (MyAttrib.Name = "name") Then
                                    MyQueryName = MyAttrib.Value
                                    If (MyQueryName.ToUpper.Equals(MyQueryDesigner.ItemName.ToUpper) = True) Then
                                        MyAttrib.Value = MyNewName
                                        MyResult = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                    If (MyResult = True) Then
                        'we found the node 
                        Exit For
                    End If
                Next
            End If

            'Save the data
            Me.SaveDocument()
            Return (True)

        Catch ex As Exception
        End Try
        Return (False)
    End Function


    ''' <summary>
    ''' Editor counterpart of RenameDesignerQuery. It works on QueryEditor elements in the Editors
    ''' section, with the same case-insensitive matching and the same early return.
    ''' </summary>
    Public Function RenameEditorQuery(ByRef MyQueryEditor As QueryEditor, ByVal MyNewName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        'If the old name the same as the new name just exit succesfully
        If (MyQueryEditor.ItemName.ToUpper.Equals(MyNewName.ToUpper) = True) Then
            Return (True)
        End If

        'Check if the solution document was properly loaded
        If (mvarEditorsElement Is Nothing) Then
            Return (False)
        End If

        Try
            'Lets get all our queries and rename the query when we find it
            Dim MyResult As Boolean = False
            If (mvarEditorsElement.ChildNodes.Count > 0) Then
                For Each MyNode As XmlElement In mvarEditorsElement.ChildNodes
                    If (MyNode.Name = "QueryEditor") Then
                        If (MyNode.Attributes.Count > 0) Then
                            Dim MyQueryName As String = ""
                            For Each MyAttrib As XmlAttribute In MyNode.Attributes
                                If (MyAttrib.Name = "name") Then
                                    MyQueryName = MyAttrib.Value
                                    If (MyQueryName.ToUpper.Equals(MyQueryEditor.ItemName.ToUpper) = True) Then
                                        MyAttrib.Value = MyNewName
                                        MyResult = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                    If (MyResult = True) Then
                        'we found the node 
                        Exit For
                    End If
                Next
            End If

            'Save the data
            Me.SaveDocument()
            Return (True)

        Catch ex As Exception
        End Try
        Return (False)
    End Function


    ''' <summary>
    ''' Writes the whole in-memory document to ItemFile. Errors are swallowed, and because the Catch
    ''' has no Return the function then yields False, the Boolean default.
    ''' </summary>
    Public Function SaveDocument() As Boolean
        Try
            'Save the changes to the file 
            Me.QueryDocument.Save(Me.ItemFile)
            Return (True)

        Catch ex As Exception
            'Just ignore errors occuring whilst saving ducment
        End Try
    End Function


    ''' <summary>
    ''' Root element markup including the QueryDynamicDocument tag, or an empty string when
    ''' initialisation found no root.
    ''' </summary>
    Public Function GetOuterXML() As String
        Dim MyResult As String = ""
        If (mvarItemRoot Is Nothing) Then
            Return (MyResult)
        Else
            Return (mvarItemRoot.OuterXml)
        End If
    End Function


    ''' <summary>
    ''' Like GetOuterXML but returns only the root's children, without the root tag itself.
    ''' </summary>
    Public Function GetInnerXML() As String
        Dim MyResult As String = ""
        If (mvarItemRoot Is Nothing) Then
            Return (MyResult)
        Else
            Return (mvarItemRoot.InnerXml)
        End If
    End Function


    ''' <summary>
    ''' Finds every element whose name matches MyObjectName, ignoring case: QueryEditor elements in
    ''' Editors and QueryDocument elements in the Dashboards section. Each match has its inner XML
    ''' replaced with MyInnerXML, so all matches are rewritten rather than just the first, and the
    ''' file is saved once if anything changed. Nothing happens when either section is missing or
    ''' MyInnerXML is empty. Any exception, such as from malformed MyInnerXML, is swallowed, and
    ''' changes made before it stay in memory unsaved.
    ''' </summary>
    Public Sub ChangeConnection(Optional ByRef MyServerName As String = "", Optional ByRef MyDatabaseName As String = "", Optional ByRef MyCubeName As String = "", Optional ByRef MyObjectName As String = "", Optional ByRef MyInnerXML As String = "")
        'Check if the solution document was properly loaded
        If (Me.EditorsElement Is Nothing) Then
            Exit Sub
        End If
        ' DocumentsElement returns the Dashboards section cached at load time.
        If (Me.DocumentsElement Is Nothing) Then
            Exit Sub
        End If

        Try
            Dim MyResult As Boolean = False
            'First find the editor node and change the connction on that node
            Dim ItemName As String = String.Empty
            If (Me.EditorsElement.ChildNodes.Count > 0) Then
                For Each EditorsChildNode As XmlElement In Me.EditorsElement.ChildNodes
                    If (EditorsChildNode.Name = "QueryEditor") Then
                        If (EditorsChildNode.Attributes.Count > 0) Then
                            ItemName = ""
                            ' The attribute loop stops on a matching name attribute, so ItemName
                            ' then holds that name. The check below repeats the comparison because
                            ' a non-matching element also leaves its name in ItemName.
                            For Each MyAttrib As XmlAttribute In EditorsChildNode.Attributes
                                If (MyAttrib.Name = "name") Then
                                    ItemName = MyAttrib.Value
                                    If (ItemName.ToUpper.Equals(MyObjectName.ToUpper) = True) Then Exit For
                                End If
                            Next
                            If (ItemName <> "") AndAlso (ItemName.ToUpper.Equals(MyObjectName.ToUpper) = True) AndAlso (MyInnerXML <> "") Then
                                EditorsChildNode.InnerXml = MyInnerXML
                                MyResult = True
                            End If
                        End If
                    End If
                Next
            End If

            'Now find the document node and change the connection on that node
            If (Me.DocumentsElement.ChildNodes.Count > 0) Then
                For Each DocumentsChildNode As XmlElement In Me.DocumentsElement.ChildNodes
                    If (DocumentsChildNode.Name = "QueryDocument") Then
                        If (DocumentsChildNode.Attributes.Count > 0) Then
                            ItemName = ""
                            For Each MyAttrib As XmlAttribute In DocumentsChildNode.Attributes
                                If (MyAttrib.Name = "name") Then
                                    ItemName = MyAttrib.Value
                                    If (ItemName.ToUpper.Equals(MyObjectName.ToUpper) = True) Then Exit For
                                End If
                            Next
                            If (ItemName <> "") AndAlso (ItemName.ToUpper.Equals(MyObjectName.ToUpper) = True) AndAlso (MyInnerXML <> "") Then
                                DocumentsChildNode.InnerXml = MyInnerXML
                                MyResult = True
                            End If
                        End If
                    End If
                Next
            End If

            'Save the data when the inner xml in  changed is succesful for document or editor query
            If (MyResult = True) Then
                Me.SaveDocument()
            End If

        Catch ex As Exception
            'do nothing when error occurs
        End Try
    End Sub

End Class
