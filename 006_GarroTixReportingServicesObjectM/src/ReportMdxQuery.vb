''' <summary>
''' Parses one query-definition XML node into an MDX query model: the statement text, command type,
''' FROM clause, selected query items and parameter definitions. The constructor stores the owning
''' dataset query and node, then InitaliseDocument walks the children and hands each recognised
''' element to a more specific Extract method, down through QueryDefinition,
''' Query/QuerySpecification, Select/Items and ParameterDefinitions. Element names are matched
''' case-insensitively on their local name, so a namespace prefix is ignored. Each extractor catches
''' its own exceptions, so a bad branch leaves earlier results in place. Items and parameter
''' definitions are kept only when their own parsing reports IsValid, and land in collections that
''' are created on first access.
''' </summary>
Public Class ReportMdxQuery
    'Member Declarations
    Private mvarReportDataSetQuery As ReportDataSetQuery
    Private mvarRootNode As System.Xml.XmlNode
    ''' <summary>
    ''' Set to True only when InitaliseDocument finishes its loop; any early Return or caught
    ''' exception leaves it False.
    ''' </summary>
    Private mvarIsValid As Boolean

    Private mvarQueryStatement As String
    Private mvarCommandType As String

    ''' <summary>
    ''' Not initialised in the constructor, so it stays Nothing unless a From element is found.
    ''' </summary>
    Private mvarFromClause As String
    Private mvarReportMdxQueryItems As ReportMdxQueryItems
    Private mvarReportMdxParameterDefinitions As ReportMdxParameterDefinitions

    ''' <summary>
    ''' Fields are set before InitaliseDocument runs because parsing passes Me to child objects,
    ''' which may read back the owner through it.
    ''' </summary>
    Public Sub New(ByRef MyReportDataSetQuery As ReportDataSetQuery, ByRef MyNode As System.Xml.XmlNode)
        mvarReportDataSetQuery = MyReportDataSetQuery
        mvarRootNode = MyNode
        mvarIsValid = False

        mvarQueryStatement = ""
        mvarCommandType = ""

        InitaliseDocument()
    End Sub
    ''' <summary>
    ''' Scans only the direct children of the root node, and only QueryDefinition children trigger
    ''' further parsing; every other element is skipped.
    ''' </summary>
    Private Sub InitaliseDocument()
        Try
            mvarIsValid = False
            If mvarRootNode Is Nothing Then Return
            If mvarRootNode.ChildNodes Is Nothing Then Return
            If mvarRootNode.ChildNodes.Count <= 0 Then Return

            Dim UcaseName As String
            For Each XMLNode As System.Xml.XmlNode In mvarRootNode.ChildNodes
                Dim NodeName As String = XMLNode.Name
                ' For a prefixed name such as "rd:QueryDefinition" the local part
                ' "QueryDefinition" is used, so prefixed and unprefixed elements match the same
                ' branch.
                If XMLNode.Prefix Is Nothing = False AndAlso XMLNode.Prefix = "" = False Then
                    If XMLNode.LocalName Is Nothing = False AndAlso XMLNode.LocalName = "" = False Then NodeName = XMLNode.LocalName
                End If
                ' Both sides of every comparison are upper-cased, which makes the match
                ' case-insensitive, e.g. "querydefinition" and "QUERYDEFINITION" both match.
                UcaseName = NodeName.ToUpper

                If UcaseName = "QueryDefinition".ToUpper Then
                    ' A QueryDefinition with no children returns from the whole method, skipping
                    ' any later siblings and leaving mvarIsValid False.
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return

                    ExtractQueryDefinition(XMLNode)
                End If
            Next

            ' Reached even when a nested extractor failed, because each one catches its own
            ' exceptions instead of letting them reach this Try.
            mvarIsValid = True
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Handles the children of a QueryDefinition element: CommandType is copied as text, while
    ''' QuerySpecification and Query are delegated to their own extractors.
    ''' </summary>
    Private Sub ExtractQueryDefinition(ByRef MyRootNode As System.Xml.XmlNode)
        Try
            'ExtractXml
            If MyRootNode Is Nothing Then Return
            If MyRootNode.ChildNodes Is Nothing Then Return
            If MyRootNode.ChildNodes.Count <= 0 Then Return
            Dim NodeName As String, UcaseName As String
            For Each XMLNode As System.Xml.XmlNode In MyRootNode.ChildNodes
                NodeName = XMLNode.Name

                If XMLNode.Prefix Is Nothing = False AndAlso XMLNode.Prefix = "" = False Then
                    If XMLNode.LocalName Is Nothing = False AndAlso XMLNode.LocalName = "" = False Then NodeName = XMLNode.LocalName
                End If
                UcaseName = NodeName.ToUpper

                ' A later CommandType element overwrites an earlier one, so the last one wins.
                If UcaseName = "CommandType".ToUpper Then
                    mvarCommandType = XMLNode.InnerText

                ElseIf UcaseName = "QuerySpecification".ToUpper Then
                    ' An empty QuerySpecification or Query returns from this method, so siblings
                    ' after it in document order are not examined.
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return
                    ExtractQuerySpecification(XMLNode)

                ElseIf UcaseName = "Query".ToUpper Then
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return
                    ExtractQuery(XMLNode)

                End If
            Next

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches the children of a QuerySpecification. Only Select and From produce data here;
    ''' Filter, Calculations, Aggregates and QueryProperties are routed to their handlers only when
    ''' they have child nodes.
    ''' </summary>
    Private Sub ExtractQuerySpecification(ByRef MyRootNode As System.Xml.XmlNode)
        Try
            If MyRootNode Is Nothing Then Return
            If MyRootNode.ChildNodes Is Nothing Then Return
            If MyRootNode.ChildNodes.Count <= 0 Then Return
            Dim NodeName As String, UcaseName As String
            For Each XMLNode As System.Xml.XmlNode In MyRootNode.ChildNodes
                NodeName = XMLNode.Name
                If XMLNode.Prefix Is Nothing = False AndAlso XMLNode.Prefix = "" = False Then
                    If XMLNode.LocalName Is Nothing = False AndAlso XMLNode.LocalName = "" = False Then NodeName = XMLNode.LocalName
                End If
                UcaseName = NodeName.ToUpper

                If UcaseName = "Select".ToUpper Then
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return

                    ExtractSelect(XMLNode)

                ElseIf UcaseName = "From".ToUpper Then
                    ' InnerText concatenates all descendant text, so markup nested inside From is
                    ' flattened into one string.
                    mvarFromClause = XMLNode.InnerText

                ElseIf UcaseName = "Filter".ToUpper Then
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return

                    ExtractFilter(XMLNode)

                ElseIf UcaseName = "Calculations".ToUpper Then
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return

                    ExtractCalculation(XMLNode)

                ElseIf UcaseName = "Aggregates".ToUpper Then
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return

                    ExtractAggregate(XMLNode)

                ElseIf UcaseName = "QueryProperties".ToUpper Then
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return

                    ExtractQueryProperty(XMLNode)

                End If
            Next

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reads the Statement text and the ParameterDefinitions list from a Query element. Statement
    ''' replaces the value reset to an empty string in the constructor.
    ''' </summary>
    Private Sub ExtractQuery(ByRef MyRootNode As System.Xml.XmlNode)
        Try
            If MyRootNode Is Nothing Then Return
            If MyRootNode.ChildNodes Is Nothing Then Return
            If MyRootNode.ChildNodes.Count <= 0 Then Return
            Dim NodeName As String, UcaseName As String
            For Each XMLNode As System.Xml.XmlNode In MyRootNode.ChildNodes
                NodeName = XMLNode.Name

                If XMLNode.Prefix Is Nothing = False AndAlso XMLNode.Prefix = "" = False Then
                    If XMLNode.LocalName Is Nothing = False AndAlso XMLNode.LocalName = "" = False Then NodeName = XMLNode.LocalName
                End If
                UcaseName = NodeName.ToUpper

                If UcaseName = "Statement".ToUpper Then
                    mvarQueryStatement = XMLNode.InnerText

                ElseIf UcaseName = "ParameterDefinitions".ToUpper Then
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return

                    ExtractParameterDefinition(XMLNode)
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a parameter definition object for each ParameterDefinition child and adds it to the
    ''' lazily created collection only if that object reports IsValid.
    ''' </summary>
    Private Sub ExtractParameterDefinition(ByRef MyRootNode As System.Xml.XmlNode)
        Try
            If MyRootNode Is Nothing Then Return
            If MyRootNode.ChildNodes Is Nothing Then Return
            If MyRootNode.ChildNodes.Count <= 0 Then Return
            Dim NodeName As String, UcaseName As String
            For Each XMLNode As System.Xml.XmlNode In MyRootNode.ChildNodes
                NodeName = XMLNode.Name
                If XMLNode.Prefix Is Nothing = False AndAlso XMLNode.Prefix = "" = False Then
                    If XMLNode.LocalName Is Nothing = False AndAlso XMLNode.LocalName = "" = False Then NodeName = XMLNode.LocalName
                End If
                UcaseName = NodeName.ToUpper

                If UcaseName = "ParameterDefinition".ToUpper Then
                    ' Unlike the other extractors, an empty entry here skips only itself and the
                    ' loop continues with the remaining siblings.
                    If XMLNode.ChildNodes Is Nothing Then Continue For
                    If XMLNode.ChildNodes.Count <= 0 Then Continue For

                    ' The new object receives Me as its owner and parses the node itself during
                    ' construction.
                    Dim MyReportMdxParameterDefinition As New ReportMdxParameterDefinition(Me, XMLNode)
                    If MyReportMdxParameterDefinition.IsValid Then Me.ReportMdxParameterDefinitions.Add(MyReportMdxParameterDefinition)

                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Looks for an Items element under Select and turns each of its children into a
    ''' ReportMdxQueryItem.
    ''' </summary>
    Private Sub ExtractSelect(ByRef MyRootNode As System.Xml.XmlNode)
        Try
            If MyRootNode Is Nothing Then Return
            If MyRootNode.ChildNodes Is Nothing Then Return
            If MyRootNode.ChildNodes.Count <= 0 Then Return
            Dim NodeName As String, UcaseName As String
            For Each XMLNode As System.Xml.XmlNode In MyRootNode.ChildNodes
                NodeName = XMLNode.Name
                If XMLNode.Prefix Is Nothing = False AndAlso XMLNode.Prefix = "" = False Then
                    If XMLNode.LocalName Is Nothing = False AndAlso XMLNode.LocalName = "" = False Then NodeName = XMLNode.LocalName
                End If
                UcaseName = NodeName.ToUpper

                If UcaseName = "Items".ToUpper Then
                    ' An empty Items element returns from the method, so a second Items sibling
                    ' later in the same Select is not reached.
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return

                    For Each XMLNode2 As System.Xml.XmlNode In XMLNode.ChildNodes
                        ' Every child of Items is passed through regardless of its element name;
                        ' the item's own IsValid check decides whether it is kept.
                        Dim MyReportMdxQueryItem As New ReportMdxQueryItem(Me, XMLNode2)
                        ' Add skips an item whose UniqueName is already present, so the first
                        ' occurrence of a UniqueName is the one retained.
                        If MyReportMdxQueryItem.IsValid Then Me.ReportMdxQueryItems.Add(MyReportMdxQueryItem)
                    Next

                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ExtractFilter(ByRef MyRootNode As System.Xml.XmlNode)

    End Sub
    Private Sub ExtractCalculation(ByRef MyRootNode As System.Xml.XmlNode)

    End Sub
    Private Sub ExtractAggregate(ByRef MyRootNode As System.Xml.XmlNode)

    End Sub
    Private Sub ExtractQueryProperty(ByRef MyRootNode As System.Xml.XmlNode)

    End Sub

    Public ReadOnly Property QueryStatement() As String
        Get
            Return mvarQueryStatement
        End Get
    End Property
    Public ReadOnly Property CommandType() As String
        Get
            Return mvarCommandType
        End Get
    End Property
    Public ReadOnly Property ReportDataSetQuery() As ReportDataSetQuery
        Get
            Return mvarReportDataSetQuery
        End Get
    End Property
    Public ReadOnly Property FromClause() As String
        Get
            Return mvarFromClause
        End Get
    End Property
    Public ReadOnly Property ReportMdxQueryItems() As ReportMdxQueryItems
        Get
            ' Created on first access, with this query as owner; ExtractSelect reaches the
            ' collection through this property, so it exists once any item has been added.
            If mvarReportMdxQueryItems Is Nothing Then mvarReportMdxQueryItems = New ReportMdxQueryItems(Me)
            Return mvarReportMdxQueryItems
        End Get
    End Property
    Public ReadOnly Property Report() As Report
        Get
            ' Delegates to the owning dataset query, so the result depends on the object passed to
            ' the constructor.
            Return ReportDataSetQuery.Report
        End Get
    End Property

    Public ReadOnly Property ReportMdxParameterDefinitions() As ReportMdxParameterDefinitions
        Get
            ' Lazily created the same way as the query items collection, and filled by
            ' ExtractParameterDefinition through this property.
            If mvarReportMdxParameterDefinitions Is Nothing Then mvarReportMdxParameterDefinitions = New ReportMdxParameterDefinitions(Me)
            Return mvarReportMdxParameterDefinitions
        End Get
    End Property

End Class

''' <summary>
''' One selected level or measure read from an item element. The constructor parses the node
''' immediately, and IsValid tells the caller whether the item has a type, a name, a unique name and
''' a caption.
''' </summary>
Public Class ReportMdxQueryItem

    Enum ItemTypeEnum
        Unknown = 0
        Level = 1
        Measure = 2
    End Enum

    'Member Declarations
    Private mvarReportMdxQuery As ReportMdxQuery

    ''' <summary>
    ''' These defaults mean that an item whose ID element is missing or unrecognised keeps Unknown
    ''' and empty names, and so fails validation.
    ''' </summary>
    Private mvarType As ItemTypeEnum = ItemTypeEnum.Unknown
    Private mvarName As String = ""
    Private mvarUniqueName As String = ""
    Private mvarDimensionName As String = ""
    Private mvarHierarchyName As String = ""
    Private mvarHierarchyUniqueName As String = ""
    Private mvarRootNode As System.Xml.XmlNode
    Private mvarIsValid As Boolean

    ''' <summary>
    ''' Left as Nothing until an ItemCaption element is read.
    ''' </summary>
    Private mvarCaption As String

    ''' <summary>
    ''' Parsing runs inside the constructor, so all properties are final once New returns.
    ''' </summary>
    Public Sub New(ByRef MyReportMdxQuery As ReportMdxQuery, ByRef MyNode As System.Xml.XmlNode)
        mvarReportMdxQuery = MyReportMdxQuery

        mvarRootNode = MyNode
        mvarIsValid = False
        InitaliseDocument()
    End Sub

    Public ReadOnly Property Type() As ItemTypeEnum
        Get
            Return mvarType
        End Get
    End Property
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return mvarIsValid
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return mvarName
        End Get
    End Property
    Public ReadOnly Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
    End Property
    Public ReadOnly Property DimensionName() As String
        Get
            Return mvarDimensionName
        End Get
    End Property
    Public ReadOnly Property HierarchyName() As String
        Get
            Return mvarHierarchyName
        End Get
    End Property
    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            Return mvarHierarchyUniqueName
        End Get
    End Property
    Public ReadOnly Property ReportMdxQuery() As ReportMdxQuery
        Get
            Return mvarReportMdxQuery
        End Get
    End Property

    ''' <summary>
    ''' Reads an ID element that describes a Level or Measure, plus an ItemCaption, then sets
    ''' IsValid from the fields gathered. All other recognised element names are matched but store
    ''' nothing.
    ''' </summary>
    Private Sub InitaliseDocument()
        Try
            mvarIsValid = False
            If mvarRootNode Is Nothing Then Return
            If mvarRootNode.ChildNodes Is Nothing Then Return
            If mvarRootNode.ChildNodes.Count <= 0 Then Return

            Dim NodeName As String, UcaseName As String
            Dim UcaseName2 As String
            For Each XMLNode As System.Xml.XmlNode In mvarRootNode.ChildNodes
                NodeName = XMLNode.Name
                If XMLNode.Prefix Is Nothing = False AndAlso XMLNode.Prefix = "" = False Then
                    If XMLNode.LocalName Is Nothing = False AndAlso XMLNode.LocalName = "" = False Then NodeName = XMLNode.LocalName
                End If
                UcaseName = NodeName.ToUpper

                ' An ID element without attributes or without child nodes returns from the method,
                ' leaving the item invalid even if a caption follows.
                If UcaseName = "ID".ToUpper Then
                    If XMLNode.Attributes Is Nothing Then Return
                    If XMLNode.Attributes.Count <= 0 Then Return
                    If XMLNode.ChildNodes Is Nothing Then Return
                    If XMLNode.ChildNodes.Count <= 0 Then Return

                    ' The type comes from the text of the first attribute, whatever its name,
                    ' compared case-insensitively against "Level" and "Measure".
                    UcaseName2 = XMLNode.Attributes(0).InnerText.ToUpper

                    ' For a Level, LevelName supplies Name and the dimension and hierarchy fields
                    ' are filled as well; a Measure supplies only Name (from MeasureName) and
                    ' UniqueName.
                    If UcaseName2 = "Level".ToUpper Then
                        mvarType = ItemTypeEnum.Level

                        For Each XMLNode2 As System.Xml.XmlNode In XMLNode.ChildNodes
                            ' Inner names are compared using the full Name without removing a
                            ' prefix, so a prefixed child such as "x:LevelName" does not match
                            ' here.
                            Dim UcaseName3 As String = XMLNode2.Name.ToUpper

                            If UcaseName3 = "DimensionName".ToUpper Then
                                mvarDimensionName = XMLNode2.InnerText

                            ElseIf UcaseName3 = "HierarchyName".ToUpper Then
                                mvarHierarchyName = XMLNode2.InnerText

                            ElseIf UcaseName3 = "HierarchyUniqueName".ToUpper Then
                                mvarHierarchyUniqueName = XMLNode2.InnerText

                            ElseIf UcaseName3 = "LevelName".ToUpper Then
                                mvarName = XMLNode2.InnerText

                            ElseIf UcaseName3 = "UniqueName".ToUpper Then
                                mvarUniqueName = XMLNode2.InnerText

                            End If
                        Next

                    ElseIf UcaseName2 = "Measure".ToUpper Then
                        mvarType = ItemTypeEnum.Measure

                        For Each XMLNode2 As System.Xml.XmlNode In XMLNode.ChildNodes
                            Dim UcaseName3 As String = XMLNode2.Name.ToUpper

                            If UcaseName3 = "MeasureName".ToUpper Then
                                mvarName = XMLNode2.InnerText

                            ElseIf UcaseName3 = "UniqueName".ToUpper Then
                                mvarUniqueName = XMLNode2.InnerText

                            End If
                        Next
                    End If

                ElseIf UcaseName = "ItemCaption".ToUpper Then
                    ' A later ItemCaption overwrites an earlier one.
                    mvarCaption = XMLNode.InnerText

                ElseIf UcaseName = "BackColor".ToUpper Then

                ElseIf UcaseName = "ForeColor".ToUpper Then

                ElseIf UcaseName = "FontFamily".ToUpper Then

                ElseIf UcaseName = "FontSize".ToUpper Then

                ElseIf UcaseName = "FontWeight".ToUpper Then

                ElseIf UcaseName = "FontStyle".ToUpper Then

                ElseIf UcaseName = "FontDecoration".ToUpper Then

                ElseIf UcaseName = "FormattedValue".ToUpper Then

                ElseIf UcaseName = "FormatString".ToUpper Then

                ElseIf UcaseName = "DisplayFolder".ToUpper Then

                ElseIf UcaseName = "UniqueName".ToUpper Then

                ElseIf UcaseName = "Key".ToUpper Then

                End If
            Next

            ' Checked in order; for example, a Measure with MeasureName and UniqueName but no
            ' ItemCaption passes the first three checks and stops at the caption, because VB
            ' string comparison treats Nothing as equal to an empty string.
            If mvarType = ItemTypeEnum.Unknown Then Return
            If mvarName = "" Then Return
            If mvarUniqueName = "" Then Return
            If mvarCaption = "" Then Return

            mvarIsValid = True
        Catch ex As Exception

        End Try
    End Sub
End Class

''' <summary>
''' Collection of query items owned by a ReportMdxQuery, keyed for lookup and de-duplication by each
''' item's UniqueName.
''' </summary>
Public Class ReportMdxQueryItems
    Inherits BaseCollectionObject

    Private mvarReportMdxQuery As ReportMdxQuery
    Public Sub New(ByRef MyReportMdxQuery As ReportMdxQuery)
        MyBase.New()
        mvarReportMdxQuery = MyReportMdxQuery
    End Sub
    ''' <summary>
    ''' Appends the item when its UniqueName is new and returns its index; for example, with two
    ''' items stored, a new item goes to index 2 and 2 is returned. A duplicate is not stored, and
    ''' the index of the item already held is returned instead.
    ''' </summary>
    Public Function Add(ByVal MyCategory As ReportMdxQueryItem) As Integer
        ' The lookup is exact and case-sensitive, so "[A]" and "[a]" count as different keys.
        If CheckingExistingItem(MyCategory.UniqueName) = False Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return List.IndexOf(Me(MyCategory.UniqueName))
        End If
    End Function
    ''' <summary>
    ''' Inserts directly without the UniqueName check, so calling it directly can store duplicates
    ''' that Add would reject.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ReportMdxQueryItem)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Public Sub Remove(ByVal MyCategory As ReportMdxQueryItem)
        List.Remove(MyCategory)
    End Sub
    Public Function Contains(ByVal MyCategory As ReportMdxQueryItem) As Boolean
        Return List.Contains(MyCategory)
    End Function

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As ReportMdxQueryItem
        Get
            Return CType(List.Item(MyIndex), ReportMdxQueryItem)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first item whose UniqueName equals the key exactly, or Nothing when none
    ''' matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Key As String) As ReportMdxQueryItem
        Get
            For Each MyReportMdxQueryItem As ReportMdxQueryItem In List
                If MyReportMdxQueryItem.UniqueName.Equals(Key) Then Return MyReportMdxQueryItem
            Next
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ' Returns the full type name,
            ' GarroTix.ReportingServices.ObjectModel.ReportMdxQueryItems.
            Return Me.GetType.FullName
        End Get
    End Property

    ''' <summary>
    ''' Walks indices 0 to Count - 1 using the integer indexer and returns True on the first exact
    ''' UniqueName match; an empty collection returns False straight away.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For X As Integer = 0 To Count - 1
            Dim Item As ReportMdxQueryItem = Me(X)
            If Item.UniqueName.Equals(Key) Then Return True
        Next
        Return False
    End Function

End Class
