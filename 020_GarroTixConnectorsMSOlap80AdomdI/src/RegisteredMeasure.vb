' Wraps one Measure element of the shared measures XML document, reading its DisplayName, Scope,
' MdxCommand, FORMAT_STRING, SOLVE_ORDER and GUID CDATA values once, when the object is
' constructed. While parsing it adds the nodes the document lacks. It saves the document through
' the owning client only when it added or changed something. IsValidDocument reports whether
' parsing reached its end, and the owning measure group keeps only valid measures. After that the
' properties work on in-memory strings, and the enclosing server, database, cube and client are
' all reached through the owning measure group.
Imports System.Xml

Friend Class RegisteredMeasure

#Region " Custom Properties Region "

    ''' <summary>
    ''' In-memory copies of the CDATA values, filled during parsing. An empty string means the node
    ''' was missing or empty. For FormatString and SolveOrder it can also mean that the scope is
    ''' Server.
    ''' </summary>
    Private mvarGUID As String = ""
    Private mvarName As String = ""
    ''' <summary>
    ''' Stays Undefined when the Scope node is missing, empty or unrecognised, and that makes the
    ''' measure invalid.
    ''' </summary>
    Private mvarScope As MeasureScopeEnum = MeasureScopeEnum.Undefined
    Private mvarMdxCommand As String = ""
    Private mvarFormatString As String = ""
    Private mvarSolveOrder As String = ""

#End Region

#Region " Enclosing Objects Region "

    ''' <summary>
    ''' The only route to Client, so it must be set before parsing starts.
    ''' </summary>
    Private mvarRegisteredMeasureGroup As RegisteredMeasureGroup

#End Region

#Region " Xml Related Variables Region "

    ''' <summary>
    ''' The root element and the first child node of each recognised child. These stay bound to the
    ''' live document, so a value written to them, as for an empty GUID, changes the document
    ''' itself.
    ''' </summary>
    Private mvarItemRoot As XmlElement
    Private mvarItemGUID As XmlCDataSection
    Private mvarItemName As XmlCDataSection
    Private mvarItemScope As XmlCDataSection
    Private mvarItemMdxCommand As XmlCDataSection
    Private mvarItemFormatString As XmlCDataSection
    Private mvarItemSolveOrder As XmlCDataSection
    Private mvarIsValidDocument As Boolean

#End Region

#Region " Constructor/Distructor Region "

    ''' <summary>
    ''' Both fields are assigned before InitialiseDocument runs, because parsing reads the root and
    ''' reaches Client.MeasuresDocument through the group.
    ''' </summary>
    Public Sub New(ByRef MyRegisteredMeasureGroup As RegisteredMeasureGroup, ByVal MyItemRoot As XmlElement)
        mvarRegisteredMeasureGroup = MyRegisteredMeasureGroup
        mvarItemRoot = MyItemRoot
        InitialiseDocument()
    End Sub

#End Region

#Region " Private Functions Region "

    ''' <summary>
    ''' Parses in a fixed order: collect the child nodes, require a name, decode the scope, then for
    ''' user-defined measures require an MDX command and add any missing format and solve order
    ''' nodes, and finally ensure a GUID. Every early Exit Sub comes before any node is appended. An
    ''' exit, or an exception caught by the outer Try, leaves IsValidDocument False.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try

            Dim UpdateFlag As Boolean = False
            ' Reset first so that any exit below reports an invalid measure.
            mvarIsValidDocument = False

            If mvarItemRoot Is Nothing Then Exit Sub
            If mvarItemRoot.Name <> "Measure" Then Exit Sub
            If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub
            ' Typing the loop variable as XmlElement means a non-element child, such as a comment,
            ' fails the cast, and the outer Catch marks the measure invalid. If a child name
            ' repeats, its last occurrence wins.
            For Each tmpXmlElement As XmlElement In mvarItemRoot.ChildNodes
                Dim tmpXmlElementName As String = tmpXmlElement.Name
                If tmpXmlElementName = "GUID" Then
                    If tmpXmlElement.ChildNodes Is Nothing Then Exit Sub
                    If tmpXmlElement.ChildNodes.Count <= 0 Then Exit Sub
                    ' A recognised element with no child node ends parsing as invalid. The first
                    ' child is converted to XmlCDataSection, so plain text content throws and is
                    ' caught the same way.
                    mvarItemGUID = tmpXmlElement.ChildNodes(0)
                ElseIf tmpXmlElementName = "DisplayName" Then
                    If tmpXmlElement.ChildNodes Is Nothing Then Exit Sub
                    If tmpXmlElement.ChildNodes.Count <= 0 Then Exit Sub
                    mvarItemName = tmpXmlElement.ChildNodes(0)
                ElseIf tmpXmlElementName = "Scope" Then
                    If tmpXmlElement.ChildNodes Is Nothing Then Exit Sub
                    If tmpXmlElement.ChildNodes.Count <= 0 Then Exit Sub
                    mvarItemScope = tmpXmlElement.ChildNodes(0)
                ElseIf tmpXmlElementName = "MdxCommand" Then
                    If tmpXmlElement.ChildNodes Is Nothing Then Exit Sub
                    If tmpXmlElement.ChildNodes.Count <= 0 Then Exit Sub
                    mvarItemMdxCommand = tmpXmlElement.ChildNodes(0)
                ElseIf tmpXmlElementName = "FORMAT_STRING" Then
                    If tmpXmlElement.ChildNodes Is Nothing Then Exit Sub
                    If tmpXmlElement.ChildNodes.Count <= 0 Then Exit Sub
                    mvarItemFormatString = tmpXmlElement.ChildNodes(0)
                ElseIf tmpXmlElementName = "SOLVE_ORDER" Then
                    If tmpXmlElement.ChildNodes Is Nothing Then Exit Sub
                    If tmpXmlElement.ChildNodes.Count <= 0 Then Exit Sub
                    mvarItemSolveOrder = tmpXmlElement.ChildNodes(0)
                End If
            Next

            ' DisplayName is the one value every measure needs. A missing or empty name leaves the
            ' measure invalid.
            If mvarItemName Is Nothing Then Exit Sub
            mvarName = mvarItemName.Value
            If mvarName.Equals(String.Empty) = True Then Exit Sub

            If mvarItemScope IsNot Nothing Then
                If mvarItemScope.Value.Equals(String.Empty) = False Then
                    ' Matching is case-insensitive against the enum member names. For example,
                    ' "server" becomes "SERVER" and selects Server.
                    Dim tmpScope As String = mvarItemScope.Value.ToUpper
                    If tmpScope = MeasureScopeEnum.Undefined.ToString.ToUpper Then
                        mvarScope = MeasureScopeEnum.Undefined
                    ElseIf tmpScope = MeasureScopeEnum.Server.ToString.ToUpper Then
                        mvarScope = MeasureScopeEnum.Server
                    ElseIf tmpScope = MeasureScopeEnum.UserDefined.ToString.ToUpper Then
                        mvarScope = MeasureScopeEnum.UserDefined
                    Else
                        mvarScope = MeasureScopeEnum.Undefined
                    End If
                End If
            End If
            ' A missing Scope node keeps the default Undefined, so missing and unknown scopes both
            ' end here as invalid.
            If mvarScope = MeasureScopeEnum.Undefined Then Exit Sub

            ' Only user-defined measures require an MDX command. Server measures skip this block
            ' and keep empty format and solve order strings.
            If mvarScope = MeasureScopeEnum.UserDefined Then
                If mvarItemMdxCommand Is Nothing Then Exit Sub
                If mvarItemMdxCommand.Value.Equals(String.Empty) = True Then Exit Sub
                mvarMdxCommand = mvarItemMdxCommand.Value

                If mvarItemFormatString IsNot Nothing Then
                    If mvarItemFormatString.Value.Equals(String.Empty) = False Then
                        ' Surrounding whitespace is trimmed, so " #,##0 " is stored as "#,##0".
                        mvarFormatString = mvarItemFormatString.Value.Trim
                    End If
                Else
                    ' A missing FORMAT_STRING is added as an empty CDATA child created from the
                    ' client's document. AppendChild throws if that document does not own the
                    ' root, and the empty Catch then skips the addition without setting
                    ' UpdateFlag.
                    Try
                        Dim tmpXmlElement As XmlElement = Client.MeasuresDocument.CreateElement("FORMAT_STRING")
                        mvarItemRoot.AppendChild(tmpXmlElement)
                        mvarItemFormatString = Client.MeasuresDocument.CreateCDataSection("")
                        tmpXmlElement.AppendChild(mvarItemFormatString)
                        UpdateFlag = True
                    Catch ex As Exception
                    End Try
                End If

                If mvarItemSolveOrder IsNot Nothing Then
                    If mvarItemSolveOrder.Value.Equals(String.Empty) = False Then
                        mvarSolveOrder = mvarItemSolveOrder.Value.Trim
                    End If
                Else
                    ' Same repair as for FORMAT_STRING, applied to a missing SOLVE_ORDER.
                    Try
                        Dim tmpXmlElement As XmlElement = Client.MeasuresDocument.CreateElement("SOLVE_ORDER")
                        mvarItemRoot.AppendChild(tmpXmlElement)
                        mvarItemSolveOrder = Client.MeasuresDocument.CreateCDataSection("")
                        tmpXmlElement.AppendChild(mvarItemSolveOrder)
                        UpdateFlag = True
                    Catch ex As Exception
                    End Try
                End If

            End If

            ' A missing GUID is created holding the name, and an empty one is overwritten with it.
            ' In both cases mvarGUID stays empty, and the GUID property falls back to the name.
            ' Example: DisplayName "Margin" with no GUID writes a GUID node containing "Margin".
            If mvarItemGUID Is Nothing Then
                Try
                    Dim tmpXmlElement As XmlElement = Client.MeasuresDocument.CreateElement("GUID")
                    mvarItemRoot.AppendChild(tmpXmlElement)
                    mvarItemGUID = Client.MeasuresDocument.CreateCDataSection(mvarName)
                    tmpXmlElement.AppendChild(mvarItemGUID)
                    UpdateFlag = True
                Catch ex As Exception
                End Try
            Else
                If mvarItemGUID.Value.Equals(String.Empty) = True Then
                    mvarItemGUID.Value = mvarName
                    UpdateFlag = True
                Else
                    mvarGUID = mvarItemGUID.Value
                End If
            End If

            ' The document is saved only when a node was added or a GUID was filled in, so a
            ' complete Measure element causes no write.
            If UpdateFlag = True Then Client.SaveMeasureDocument()

            ' Reached only after every check has passed. The owning group adds the measure only
            ' when this is True.
            mvarIsValidDocument = True

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Public Properties Region "

    ''' <summary>
    ''' On first read, an empty GUID is replaced by the current name and kept, so a later rename
    ''' does not change it. Example: name "Margin", read GUID, then set Name to "Profit", and GUID
    ''' still returns "Margin".
    ''' </summary>
    Public ReadOnly Property GUID() As String
        Get
            If mvarGUID Is Nothing Then mvarGUID = ""
            If mvarGUID = "" Then mvarGUID = mvarName
            Return mvarGUID
        End Get
    End Property
    ''' <summary>
    ''' The setters of Name, MdxCommand, FormatString and SolveOrder change only the in-memory
    ''' string. The CDATA nodes and the saved document keep their old values.
    ''' </summary>
    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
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
    Public Property FormatString() As String
        Get
            Return mvarFormatString
        End Get
        Set(ByVal Value As String)
            mvarFormatString = Value
        End Set
    End Property
    Public Property SolveOrder() As String
        Get
            Return mvarSolveOrder
        End Get
        Set(ByVal Value As String)
            mvarSolveOrder = Value
        End Set
    End Property
    Public ReadOnly Property Scope() As MeasureScopeEnum
        Get
            Return mvarScope
        End Get
    End Property
    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            Return mvarIsValidDocument
        End Get
    End Property

#End Region

#Region " Public Enclosing Objects Properties Region "

    Public ReadOnly Property RegisteredMeasureGroup() As RegisteredMeasureGroup
        Get
            Return mvarRegisteredMeasureGroup
        End Get
    End Property
    ''' <summary>
    ''' These getters all delegate to the owning group, so they throw NullReferenceException if the
    ''' group is Nothing.
    ''' </summary>
    Public ReadOnly Property RegisteredCube() As RegisteredCube
        Get
            Return mvarRegisteredMeasureGroup.RegisteredCube
        End Get
    End Property
    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            Return mvarRegisteredMeasureGroup.RegisteredDatabase
        End Get
    End Property
    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return mvarRegisteredMeasureGroup.RegisteredServer
        End Get
    End Property
    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return mvarRegisteredMeasureGroup.Client
        End Get
    End Property

#End Region

#Region " Friend Xml Related Properties Region "

    ''' <summary>
    ''' Gives other classes in the assembly access to the live Measure element.
    ''' </summary>
    Friend ReadOnly Property ItemRoot() As XmlElement
        Get
            Return mvarItemRoot
        End Get
    End Property

#End Region

End Class
