' Keeps a designer's inner queries (a group name, a display name and an MDX command each) in two
' places: an in-memory list, and an "InnerQueries" element under the designer's XML root, with the
' document saved to its item file after each change. AddDesignerInnerQueries rewrites both from
' cloned entries. The DesignerInnerQueries property rebuilds the list from the XML only while the
' list is empty, and it also rereads the UseInnerQuery flag. DesignerInnerQueries is a list keyed
' by ItemName. QueryDesigners finds designers by name regardless of case.
' ZaldezoQueryDynamicDocument writes editors, designers and dashboards into one XML document.
Imports GarroTix.Common.Licensing.GarroTixCertificate
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.IO
Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements ILocalization
#Region "Inner Query Designer"
    ''' <summary>
    ''' Holds the flag last written by AddDesignerInnerQueries or last read from the XML attribute
    ''' by the DesignerInnerQueries property.
    ''' </summary>
    Public ReadOnly Property UseInnerQuery() As Boolean
        Get
            Return mvarUseInnerQuery
        End Get
    End Property
    ''' <summary>
    ''' Returns at once when no query document is loaded. Otherwise it replaces, rather than merges,
    ''' both the element's content and the in-memory list. The caller's list is only read, and its
    ''' entries are cloned, so later edits to it do not reach the designer.
    ''' </summary>
    Public Sub AddDesignerInnerQueries(ByRef MyDesignerInnerQueries As DesignerInnerQueries, Optional ByVal MyUseInnerQuery As Boolean = False)
        If mvarQueryDocument Is Nothing Then Exit Sub
        If mvarItemDesignerInnerQueries Is Nothing Then
            ' The element is created once, starts with UseInnerQuery false, and then stays
            ' referenced by mvarItemDesignerInnerQueries for the Get/Set InnerXML methods.
            mvarItemDesignerInnerQueries = mvarQueryDocument.CreateElement("InnerQueries")
            mvarItemDesignerInnerQueries.SetAttribute("UseInnerQuery", Xml.XmlConvert.ToString(False))
            mvarItemRoot.AppendChild(mvarItemDesignerInnerQueries)
        End If
        ' XmlElement.RemoveAll strips attributes as well as children, so the UseInnerQuery
        ' attribute has to be written again right after this.
        If Not (mvarItemDesignerInnerQueries.ChildNodes Is Nothing) AndAlso mvarItemDesignerInnerQueries.ChildNodes.Count > 0 Then
            mvarItemDesignerInnerQueries.RemoveAll()
        End If
        If MyUseInnerQuery = True Then
            mvarItemDesignerInnerQueries.SetAttribute("UseInnerQuery", Xml.XmlConvert.ToString(True))
        Else
            mvarItemDesignerInnerQueries.SetAttribute("UseInnerQuery", Xml.XmlConvert.ToString(False))
        End If
        mvarUseInnerQuery = MyUseInnerQuery
        ' This first save stores the flag with an empty element; the entries are only written by
        ' the save at the end of the method.
        mvarQueryDocument.Save(mvarItemFile)

        ' Add with the uniqueness check keeps only the first entry for each ItemName. For example,
        ' passing two entries named "Sales" stores and writes just the first one.
        mvarInnerQueries = New DesignerInnerQueries
        If Not (MyDesignerInnerQueries Is Nothing) AndAlso MyDesignerInnerQueries.Count > 0 Then
            For Each designerInnerQuery As DesignerInnerQuery In MyDesignerInnerQueries
                mvarInnerQueries.Add(designerInnerQuery.Clone, True)
            Next
        End If
        If mvarInnerQueries.Count > 0 Then
            Dim mvarItemDesignerInnerQuery, mvarNewItem As Xml.XmlElement
            Dim mvarCDataSection As Xml.XmlCDataSection
            For Each designerInnerQuery As DesignerInnerQuery In mvarInnerQueries
                ' Each entry is written as InnerQuery with InnerQueryGroup, DisplayName and
                ' MdxCommand children holding CDATA. The reader in DesignerInnerQueries accepts
                ' only a CDATA first child, so the two must keep this shape in step.
                mvarNewItem = mvarQueryDocument.CreateElement("InnerQuery")
                mvarItemDesignerInnerQuery = mvarQueryDocument.CreateElement("InnerQueryGroup")
                mvarCDataSection = mvarQueryDocument.CreateCDataSection(designerInnerQuery.GroupName)
                mvarItemDesignerInnerQuery.AppendChild(mvarCDataSection)
                mvarNewItem.AppendChild(mvarItemDesignerInnerQuery)
                mvarItemDesignerInnerQuery = mvarQueryDocument.CreateElement("DisplayName")
                mvarCDataSection = mvarQueryDocument.CreateCDataSection(designerInnerQuery.ItemName)
                mvarItemDesignerInnerQuery.AppendChild(mvarCDataSection)
                mvarNewItem.AppendChild(mvarItemDesignerInnerQuery)
                mvarItemDesignerInnerQuery = mvarQueryDocument.CreateElement("MdxCommand")
                mvarCDataSection = mvarQueryDocument.CreateCDataSection(designerInnerQuery.MdxCommand)
                mvarItemDesignerInnerQuery.AppendChild(mvarCDataSection)
                mvarNewItem.AppendChild(mvarItemDesignerInnerQuery)
                mvarItemDesignerInnerQueries.AppendChild(mvarNewItem)
            Next
        End If
        mvarQueryDocument.Save(mvarItemFile)
    End Sub
    ''' <summary>
    ''' Returns "" when the element was never created. Otherwise it returns only the child markup;
    ''' the element's own UseInnerQuery attribute is not part of InnerXml.
    ''' </summary>
    Public Function GetDesignerInnerQueriesInnerXML() As String
        GetDesignerInnerQueriesInnerXML = ""
        If mvarItemDesignerInnerQueries Is Nothing Then Exit Function
        Return mvarItemDesignerInnerQueries.InnerXml
    End Function
    ''' <summary>
    ''' Returns False without saving when either the text or the element is missing. The in-memory
    ''' list is left untouched, and DesignerInnerQueries rereads the XML only while that list is
    ''' empty.
    ''' </summary>
    Public Function SetDesignerInnerQueriesInnerXML(ByVal MyInnerXML As String) As Boolean
        SetDesignerInnerQueriesInnerXML = False
        If MyInnerXML Is Nothing Then Exit Function
        If mvarItemDesignerInnerQueries Is Nothing Then Exit Function
        ' Setting InnerXml replaces the old child content only, so the UseInnerQuery attribute
        ' is kept. Text that is not well-formed XML makes this assignment throw.
        mvarItemDesignerInnerQueries.InnerXml = MyInnerXML
        mvarQueryDocument.Save(mvarItemFile)
        Return True
    End Function
    ''' <summary>
    ''' Builds a fresh list of clones, so callers can change it freely. It returns an empty list
    ''' when nothing has been loaded or added.
    ''' </summary>
    Public Function GetDesignerInnerQueries() As DesignerInnerQueries
        GetDesignerInnerQueries = New DesignerInnerQueries
        If mvarInnerQueries Is Nothing Then Exit Function
        If mvarInnerQueries.Count > 0 Then
            For Each designerInnerQuery As DesignerInnerQuery In mvarInnerQueries
                GetDesignerInnerQueries.Add(designerInnerQuery.Clone, True)
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns the designer's own list, not a copy. While that list is empty, every call parses the
    ''' XML again, and an XML section with no usable entries leaves it empty.
    ''' </summary>
    Public ReadOnly Property DesignerInnerQueries() As DesignerInnerQueries
        Get
            If mvarInnerQueries Is Nothing Then mvarInnerQueries = New DesignerInnerQueries
            If mvarInnerQueries.Count > 0 Then Return mvarInnerQueries
            If mvarItemDesignerInnerQueries Is Nothing Then Return mvarInnerQueries
            Dim mvarDesignerInnerQuery As Xml.XmlElement
            Dim mvarNewInnerQuery As DesignerInnerQuery
            Dim mvarGroupName, mvarItemName, mvarMdxCommand As String
            Dim mvarSubItemNode As Xml.XmlElement
            Dim mvarNodeName As String
            ' The flag is reset on each parse. A missing attribute or a value that
            ' XmlConvert.ToBoolean rejects (it accepts only true, false, 1 or 0) leaves it False.
            mvarUseInnerQuery = False
            If Not (mvarItemDesignerInnerQueries.Attributes Is Nothing) AndAlso mvarItemDesignerInnerQueries.Attributes.Count > 0 AndAlso Not (mvarItemDesignerInnerQueries.Attributes("UseInnerQuery") Is Nothing OrElse mvarItemDesignerInnerQueries.Attributes("UseInnerQuery").Value Is Nothing) Then
                Try
                    mvarUseInnerQuery = Xml.XmlConvert.ToBoolean(mvarItemDesignerInnerQueries.Attributes("UseInnerQuery").Value)
                Catch mvarException As Exception
                    mvarUseInnerQuery = False
                End Try
            End If
            If mvarItemDesignerInnerQueries.ChildNodes Is Nothing Then Return mvarInnerQueries
            If mvarItemDesignerInnerQueries.ChildNodes.Count <= 0 Then Return mvarInnerQueries
            For Each mvarDesignerInnerQuery In mvarItemDesignerInnerQueries.ChildNodes
                If mvarDesignerInnerQuery.Name.Equals("InnerQuery") AndAlso Not (mvarDesignerInnerQuery.ChildNodes Is Nothing) AndAlso mvarDesignerInnerQuery.ChildNodes.Count > 0 Then
                    mvarNewInnerQuery = New DesignerInnerQuery(Me)
                    mvarGroupName = ""
                    mvarItemName = ""
                    mvarMdxCommand = ""
                    ' Sub-elements may come in any order, unknown names are ignored, and a
                    ' repeated name overwrites the earlier value. A sub-element holding plain text
                    ' instead of CDATA leaves that value as "".
                    For Each mvarSubItemNode In mvarDesignerInnerQuery.ChildNodes
                        mvarNodeName = mvarSubItemNode.Name
                        Select Case mvarNodeName
                            Case "InnerQueryGroup" '//New Inner Query
                                If mvarSubItemNode.ChildNodes.Count > 0 AndAlso Not (mvarSubItemNode.ChildNodes.Item(0) Is Nothing) AndAlso mvarSubItemNode.ChildNodes.Item(0).GetType Is GetType(Xml.XmlCDataSection) Then
                                    mvarGroupName = mvarSubItemNode.ChildNodes.Item(0).Value
                                End If
                            Case "DisplayName"
                                If mvarSubItemNode.ChildNodes.Count > 0 AndAlso Not (mvarSubItemNode.ChildNodes.Item(0) Is Nothing) AndAlso mvarSubItemNode.ChildNodes.Item(0).GetType Is GetType(Xml.XmlCDataSection) Then
                                    mvarItemName = mvarSubItemNode.ChildNodes.Item(0).Value
                                End If
                            Case "MdxCommand"
                                If mvarSubItemNode.ChildNodes.Count > 0 AndAlso Not (mvarSubItemNode.ChildNodes.Item(0) Is Nothing) AndAlso mvarSubItemNode.ChildNodes.Item(0).GetType Is GetType(Xml.XmlCDataSection) Then
                                    mvarMdxCommand = mvarSubItemNode.ChildNodes.Item(0).Value
                                End If
                        End Select

                    Next

                    ' An entry missing any of the three parts is dropped. IsValid also rejects
                    ' whitespace-only values: an MdxCommand of "   " passes the <> "" test here
                    ' but fails IsValid.
                    If mvarGroupName <> "" AndAlso mvarItemName <> "" AndAlso mvarMdxCommand <> "" Then
                        mvarNewInnerQuery.GroupName = mvarGroupName
                        mvarNewInnerQuery.ItemName = mvarItemName
                        mvarNewInnerQuery.MdxCommand = mvarMdxCommand
                        If mvarNewInnerQuery.IsValid Then
                            mvarInnerQueries.Add(mvarNewInnerQuery, True)
                        End If
                    End If

                End If

            Next
            Return mvarInnerQueries
        End Get
    End Property
#End Region
End Class
''' <summary>
''' One named MDX command inside a group, tied to the QueryDesigner that owns it. IsIncluded and
''' IsVisible both start as True.
''' </summary>
Public Class DesignerInnerQuery
    Inherits BaseOlapElement
    Implements IHierarchy
#Region "Private"
    Private mvarDesigner As QueryDesigner
    Private mvarGroupName As String
    Private mvarItemName As String
    Private mvarMdxCommand As String
    Private mvarIncluded As Boolean = True
    Private mvarVisible As Boolean = True
#End Region
    Public Sub New(ByRef MyDesigner As QueryDesigner)
        mvarDesigner = MyDesigner
        mvarItemName = ""
        mvarMdxCommand = ""
        mvarGroupName = ""
    End Sub
    ''' <summary>
    ''' Stores the values as given, without checks; IsValid is where emptiness is tested.
    ''' </summary>
    Public Sub New(ByRef MyDesigner As QueryDesigner, ByVal MyGroupName As String, ByVal MyItemName As String, ByVal MyMdxCommand As String)
        mvarDesigner = MyDesigner
        mvarGroupName = MyGroupName
        mvarItemName = MyItemName
        mvarMdxCommand = MyMdxCommand
    End Sub
    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(ByVal Value As Boolean)
            mvarIncluded = Value
        End Set
    End Property
    Public Property IsVisible() As Boolean
        Get
            Return mvarVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarVisible = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies the designer reference, the three strings and IsIncluded. IsVisible is not copied, so
    ''' every clone starts visible.
    ''' </summary>
    Public Function Clone() As DesignerInnerQuery
        Clone = New DesignerInnerQuery(QueryDesigner)
        Clone.GroupName = mvarGroupName
        Clone.ItemName = mvarItemName
        Clone.MdxCommand = mvarMdxCommand
        Clone.IsIncluded = mvarIncluded
    End Function

    Public ReadOnly Property QueryDesigner() As QueryDesigner
        Get
            Return mvarDesigner
        End Get
    End Property
    Public Property GroupName() As String
        Get
            Return mvarGroupName
        End Get
        Set(ByVal Value As String)
            mvarGroupName = Value
        End Set
    End Property
    Public Property ItemName() As String
        Get
            Return mvarItemName
        End Get
        Set(ByVal Value As String)
            mvarItemName = Value
        End Set
    End Property
    Public Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
        Set(ByVal Value As String)
            mvarMdxCommand = Value
        End Set
    End Property
    ''' <summary>
    ''' Each value is trimmed before the comparison, so a value of only spaces counts as empty.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            If GroupName.Trim = "" Then Return False
            If ItemName.Trim = "" Then Return False
            If MdxCommand.Trim = "" Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Each call builds a new chain of client, server, database, cube, dimension and hierarchy with
    ''' placeholder values, so the inner query can be used where an IHierarchy is expected. The
    ''' dimension and hierarchy both get Name and UniqueName "[DesignerInnerQuery - X]", where X is
    ''' Me.Name; "Top10" gives "[DesignerInnerQuery - Top10]". Repeated calls return different
    ''' objects.
    ''' </summary>
    ReadOnly Property Heirarchy() As Heirarchy Implements IHierarchy.Heirarchy
        Get
            Dim mvarParentClient As New Server.Client
            Dim mvarParentServer As New Server.Server(mvarParentClient, "DesignerInnerQuery", "DesignerInnerQuery", "DesignerInnerQuery", "DesignerInnerQuery", Now, "", OlapOriginTypeEnum.ConnectionString, "", "", "", "")
            Dim mvarParentDatabase As New Database(mvarParentServer)
            Dim mvarParentCube As New Cube(mvarParentDatabase)
            Dim mvarParentDimension As New Dimension(mvarParentCube)
            mvarParentDimension.Name = String.Format("[DesignerInnerQuery - {0}]", Me.Name)
            mvarParentDimension.UniqueName = String.Format("[DesignerInnerQuery - {0}]", Me.Name)
            Dim mvarParentHeirarchy As New Heirarchy(mvarParentDimension)
            mvarParentHeirarchy.Name = String.Format("[DesignerInnerQuery - {0}]", Me.Name)
            mvarParentHeirarchy.UniqueName = String.Format("[DesignerInnerQuery - {0}]", Me.Name)
            Return mvarParentHeirarchy
        End Get
    End Property

End Class
''' <summary>
''' Lookups and duplicate checks go by ItemName using String.Equals, which is ordinal and
''' case-sensitive, so "Sales" and "sales" count as different entries.
''' </summary>
Public Class DesignerInnerQueries
    Inherits List(Of DesignerInnerQuery)
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Insert at Count appends to the end. When the check finds the name already present, nothing
    ''' is added and the result is IndexOf of the passed object, not the position of the stored
    ''' entry that has that name.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As DesignerInnerQuery, ByVal MyCheckUniqueName As Boolean) As Integer
        If MyCheckUniqueName Then
            If CheckingExistingItem(MyCategory) = False Then
                Insert(Count, MyCategory)
                Return Count - 1
            End If
            Return IndexOf(MyCategory)
        Else
            Insert(Count, MyCategory)
            Return Count - 1
        End If
    End Function
    ''' <summary>
    ''' Linear scan that is True on the first ItemName equal to Key; an empty list gives False.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim mvarTotalCount, mvarIndex As Integer
        Dim mvarItem As DesignerInnerQuery
        If Count <= 0 Then Return False
        mvarTotalCount = Count - 1
        For mvarIndex = 0 To mvarTotalCount
            mvarItem = Me(mvarIndex)
            If mvarItem.ItemName.Equals(Key) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same scan as the public overload, keyed by the candidate's ItemName; Add relies on it.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal MyCategory As DesignerInnerQuery) As Boolean
        Dim mvarTotalCount, mvarIndex As Integer
        Dim mvarItem As DesignerInnerQuery
        If Count <= 0 Then Return False
        mvarTotalCount = Count - 1
        For mvarIndex = 0 To mvarTotalCount
            mvarItem = Me(mvarIndex)
            If mvarItem.ItemName.Equals(MyCategory.ItemName) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the first entry whose ItemName matches exactly, or Nothing when the list is empty or
    ''' no entry matches.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As DesignerInnerQuery
        Get
            Dim mvarTotalCount, mvarIndex As Integer
            Dim mvarItem As DesignerInnerQuery
            If Count <= 0 Then Return Nothing
            mvarTotalCount = Count - 1
            For mvarIndex = 0 To mvarTotalCount
                mvarItem = Me(mvarIndex)
                If mvarItem.ItemName.Equals(Mykey) Then Return mvarItem
            Next
            Return Nothing
        End Get
    End Property
End Class
''' <summary>
''' Holds the designers of one solution; Project and Client are read through that solution on every
''' access.
''' </summary>
Public Class QueryDesigners
    Inherits CPBaseCollection(Of QueryDesigner)
    Private mvarSolution As Solution
    Public Sub New(ByRef MySolution As Solution)
        MyBase.New()
        mvarSolution = MySolution
    End Sub
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryDesigners
        End Get
    End Property
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property
    ''' <summary>
    ''' Compares both names upper-cased, so the lookup ignores case, unlike
    ''' DesignerInnerQueries.Item. It returns the first match, or Nothing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As QueryDesigner
        Get
            Dim mvarTotalCount, mvarIndex As Integer
            Dim mvarItem As QueryDesigner
            With Me
                If .Count <= 0 Then Return Nothing
                For Each mvarItem In Me
                    If mvarItem.ItemName.ToUpper.Equals(Mykey.ToUpper) Then Return mvarItem
                Next
                Return Nothing
            End With
        End Get
    End Property
    Public ReadOnly Property Solution() As Solution
        Get
            Return mvarSolution
        End Get
    End Property
    Public ReadOnly Property Project() As Project
        Get
            Return mvarSolution.Project
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarSolution.Client
        End Get
    End Property

End Class
''' <summary>
''' Gathers editors, designers and dashboards under a document name and serializes them into one XML
''' document.
''' </summary>
Public Class ZaldezoQueryDynamicDocument
    Private name As String = ""
    Private editors As IList(Of QueryEditor) = New List(Of QueryEditor)()
    Private designers As IList(Of QueryDesigner) = New List(Of QueryDesigner)()
    Private dashboards As IList(Of QueryDashBoard) = New List(Of QueryDashBoard)()

    Public Sub New(name As String)
        Me.name = name
    End Sub

    ''' <summary>
    ''' An editor already in the list, as judged by the list's Contains, is not added a second time.
    ''' </summary>
    Public Sub AddEditor(editor As QueryEditor)
        If Not editors.Contains(editor) Then
            editors.Add(editor)
        End If
    End Sub

    ''' <summary>
    ''' The two flags reach the editors only; designers are always written in full.
    ''' </summary>
    Public Sub Save(path As String, Optional saveParameters As Boolean = True, Optional saveHistories As Boolean = True)
        Dim s = ToXml(saveParameters, saveHistories)

        s.Save(path)
    End Sub

    ''' <summary>
    ''' Layout: an XML declaration, then a root QueryDynamicDocument with a name attribute, then
    ''' Editors, Designers and Dashboards sections in that order, each filled by its members.
    ''' </summary>
    Public Function ToXml(Optional ByVal withParameters As Boolean = True, Optional ByVal withHistories As Boolean = True) As Orion.Core.CubePlayerXmlDocument
        Dim doc As New Orion.Core.CubePlayerXmlDocument()

        With doc
            Dim declarationNode = .CreateXmlDeclaration("1.0", "UTF-16", "")


            Dim documentNode = .CreateElement("QueryDynamicDocument")

            documentNode.SetAttribute("name", name)
            .AppendChild(documentNode)
            ' The root is appended first and the declaration is then inserted in front of it, so
            ' the declaration ends up as the first node.
            .InsertBefore(declarationNode, documentNode)

            Dim editorsNode = .CreateElement("Editors")

            documentNode.AppendChild(editorsNode)

            For Each editor In editors
                ' This method creates the QueryEditor element and its name and description
                ' attributes. BuildXmlDocument fills in the rest and is given the same document,
                ' so its nodes come from that document.
                Dim editorNode = .CreateElement("QueryEditor")

                editorNode.SetAttribute("name", editor.ItemName)
                editorNode.SetAttribute("description", editor.ItemDescription)
                editorsNode.AppendChild(editorNode)
                editor.BuildXmlDocument(editorNode, doc, withParameters, withHistories)
            Next

            Dim designersNode = .CreateElement("Designers")

            documentNode.AppendChild(designersNode)

            For Each designer In designers
                ' Each designer adds its own nodes under Designers. True, True is passed
                ' regardless of withParameters and withHistories.
                designer.BuildXmlDocument(designersNode, doc, True, True)
            Next

            Dim dashboardsNode = .CreateElement("Dashboards")

            documentNode.AppendChild(dashboardsNode)

            For Each dashboard In dashboards
                dashboard.BuildXmlDocument(dashboardsNode, doc)
            Next
        End With

        Return doc
    End Function

    ''' <summary>
    ''' Takes no input and returns a new document named literally "name", with empty editor,
    ''' designer and dashboard lists.
    ''' </summary>
    Public Shared Function FromXml() As ZaldezoQueryDynamicDocument
        Dim result As New ZaldezoQueryDynamicDocument("name")

        Return result
    End Function
End Class
