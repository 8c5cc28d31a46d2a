' Manages one static report document: an XML file or element whose QueryStaticReport root carries
' name, location and Direction attributes and holds a QueryStaticReportGroups element and a
' Comments element. The constructors, the ItemRoot setter and CreateXMLNode all lead into
' InitialiseDocument. It parses the source into a fresh CubePlayerXmlDocument, checks the root,
' keeps pointers to the groups and comments elements, and sets IsValidDocument. The
' QueryStaticReportGroups property builds group objects from the groups element whenever its
' collection is empty, so a reload is done by clearing the collection and parsing again.
' ShortTooltip and the comment, rename and save members all read and write that same parsed
' document.
Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.AdomdQueryScanner.VBParser
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.QueryContext
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.Utility
Imports GarroTix.Utility.Ostalo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames

''' <summary>
''' QueryStaticReport Class encapsulates #CubePlayer Query Static Report Document #
''' It stores repositories to QueryStaticReportGroup Objects
''' </summary>
''' <remarks></remarks>
Public Class QueryStaticReport
    Inherits BaseObject
    Implements Server.ILocalization
    '------------------------------------------
    ' QueryDocumentReportDoc Class variables
    '
    Private mvarStaticReport As StaticReport        ' local copy
    ''' <summary>
    ''' Defaults to Horizontal in the constructor. InitialiseDocument overwrites it from the
    ''' Direction attribute, and CreateXMLNode writes it back out.
    ''' </summary>
    Private mvarDirection As QueryDocumentDirection ' local copy
    ''' <summary>
    ''' Parsed document that every save writes. Each successful InitialiseDocument replaces it, and
    ''' it stays Nothing until a source has been parsed, which is the condition CreateXMLNode
    ''' requires before building a new document.
    ''' </summary>
    Private mvarQueryDocument As GarroTix.Orion.Core.CubePlayerXmlDocument   'local copy
    ''' <summary>
    ''' Element accepted by ValidateClientElement. Apart from the ClientElement property, nothing
    ''' else in this class reads it.
    ''' </summary>
    Private mvarClientElement As XmlElement
    ''' <summary>
    ''' One-shot source for the next InitialiseDocument. When it is set, the document is parsed from
    ''' this element's XML instead of from mvarItemFile, and it is cleared as soon as it is read, so
    ''' any later reload comes from the file.
    ''' </summary>
    Private mvarLoadElement As XmlElement

    '------------------------------------------
    ' #CubePlayer Query Static Report Document# XML Nodes
    '
    Private mvarItemRoot As XmlElement
    ''' <summary>
    ''' Group objects owned by this report. The QueryStaticReportGroups property fills them lazily
    ''' from mvarItemQueryStaticReportGroups, and only while the collection is empty.
    ''' </summary>
    Private mvarQueryStaticReportGroups As QueryStaticReportGroups
    ''' <summary>
    ''' Points at the QueryStaticReportGroups element inside mvarQueryDocument. It must be set
    ''' before the groups property is read, or that property returns an empty collection.
    ''' </summary>
    Private mvarItemQueryStaticReportGroups As XmlElement
    ''' <summary>
    ''' Points at the Comments element of the current document. ItemComments reads and writes only
    ''' its first child, and only when that child is a CDATA section.
    ''' </summary>
    Private mvarItemComments As XmlElement

    '------------------------------------------
    '
    Private mvarSaveReport As Boolean

    '------------------------------------------
    ' Localization Properties
    '
    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.English
    ''' <summary>
    ''' Culture chosen by the SelectedLanguage setter. ShortTooltip assigns it to the localization
    ''' resources when the language changes.
    ''' </summary>
    Private mvarCulture As System.Globalization.CultureInfo


#Region "Class Instantiation"

    ''' <summary>
    ''' QueryStaticReport Class Initialize procedure
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Sets the default state that every other constructor chains to: no owner, horizontal
        ' layout, an empty group collection owned by this report, and saving enabled.
        MyBase.New()

        mvarObjectType = ObjectTypeEnum.QueryStaticReport
        mvarStaticReport = Nothing
        mvarDirection = QueryDocumentDirection.Horizontal
        ' Created empty here, so the groups property fills it from XML the first time it is read
        ' after a document has been parsed.
        mvarQueryStaticReportGroups = New QueryStaticReportGroups(Me)
        mvarSaveReport = True

    End Sub

    ''' <summary>
    ''' QueryStaticReport Class Initialize procedure
    ''' </summary>
    ''' <param name="MyStaticReport">StaticReport Class Instance of Query Document Owner to be set as Property</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef MyStaticReport As StaticReport)
        ' Chains to the parameterless constructor so the defaults exist before the owner is
        ' stored. No document is parsed by this overload.
        Me.New()
        mvarStaticReport = MyStaticReport
    End Sub

    ''' <summary>
    ''' QueryStaticReport Class Initialize procedure
    ''' </summary>
    ''' <param name="MyStaticReport">StaticReport Class Instance of Query Document Owner to be set as Property</param>
    ''' <param name="MyProjectFile">String the Fill Path And Name of New Query Document File</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef MyStaticReport As StaticReport, _
                    ByVal MyProjectFile As String)

        ' No load element is set, so InitialiseDocument reads the document from MyProjectFile.
        Me.New(MyStaticReport)
        mvarItemFile = MyProjectFile
        Call InitialiseDocument()

    End Sub

    ''' <summary>
    ''' QueryStaticReport Class Initialize procedure
    ''' </summary>
    ''' <param name="MyStaticReport">StaticReport Class Instance of Query Document Owner to be set as Property</param>
    ''' <param name="MyProjectName">String Name of New Query Document File</param>
    ''' <param name="MyProjectLocation">String the Path of File Folder of New Query Document File</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef MyStaticReport As StaticReport, _
                    ByVal MyProjectName As String, _
                    ByVal MyProjectLocation As String)

        Me.New(MyStaticReport)
        mvarItemName = MyProjectName
        mvarItemLocation = MyProjectLocation
        ' The file name is built by joining the parts with a backslash. For example, location
        ' "Reports" and name "Sales" give "Reports\Sales.staticReport-cfg". The document is then
        ' read from that file.
        mvarItemFile = MyProjectLocation + "\" + MyProjectName + ".staticReport-cfg"
        Call InitialiseDocument()

    End Sub

    ''' <summary>
    ''' QueryStaticReport Class Initialize procedure
    ''' </summary>
    ''' <param name="MyStaticReport">StaticReport Class Instance of Query Document Owner to be set as Property</param>
    ''' <param name="MyClientElement">XmlElement Node Containing Valid Query Document Definition</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef MyStaticReport As StaticReport, _
                    ByVal MyClientElement As XmlElement)

        Me.New(MyStaticReport)
        ' The element check needs only a name attribute in first position that is not blank.
        ' InitialiseDocument also requires location and Direction attributes, so an element can
        ' pass here and still leave IsValidDocument False. If the check fails, nothing is parsed
        ' and QueryDocument stays Nothing.
        If Me.ValidateClientElement(MyClientElement) Then
            mvarClientElement = MyClientElement
            ' Setting mvarLoadElement makes InitialiseDocument parse this element's XML instead of
            ' reading a file.
            mvarLoadElement = MyClientElement
            Call InitialiseDocument()
        End If

    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' SaveReport Boolean Property 
    ''' If False Disables Saving Of Report
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Property SaveReport() As Boolean
        Get
            ' Consulted by SaveDocument and Rename before they write the file.
            Return mvarSaveReport
        End Get
        Set(ByVal value As Boolean)
            mvarSaveReport = value
        End Set
    End Property

    ''' <summary>
    ''' ActiveQueryReportGroups Read Property DataType QueryStaticReportGroups
    ''' </summary>
    ''' <value>QueryStaticReportGroups</value>
    ''' <returns>QueryStaticReportGroups</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property QueryStaticReportGroups() As QueryStaticReportGroups
        Get
            Dim myQueryGroupXmlNode As XmlElement
            Dim myQueryGroup As QueryStaticReportGroup

            ' Recreates the collection if it was ever cleared to Nothing, so callers always
            ' receive an object.
            If mvarQueryStaticReportGroups Is Nothing Then
                ' No Document To Query
                mvarQueryStaticReportGroups = New QueryStaticReportGroups(Me)
            End If

            ' Loads only when the collection is empty. Once filled, later edits to the XML are not
            ' reflected until the collection is cleared, which the ItemRoot setter and
            ' CreateXMLNode do before reparsing.
            If mvarQueryStaticReportGroups.Count = 0 Then
                ' No Loaded QueryStaticReportGroup Collection
                ' Load Document QueryReportGroup Collection
                If mvarItemQueryStaticReportGroups Is Nothing Then
                    ' No groups element has been recorded yet (no document parsed, or it had
                    ' none), so the empty collection is returned.
                    Return mvarQueryStaticReportGroups
                End If
                If mvarItemQueryStaticReportGroups.ChildNodes Is Nothing Then
                    Return mvarQueryStaticReportGroups
                End If
                If mvarItemQueryStaticReportGroups.ChildNodes.Count <= 0 Then
                    Return mvarQueryStaticReportGroups
                End If
                ' The "*" selection returns only child elements, so text, comment and CDATA nodes
                ' are skipped. Elements with any other name are ignored as well.
                For Each myQueryGroupXmlNode In mvarItemQueryStaticReportGroups.SelectNodes("*")
                    If myQueryGroupXmlNode.Name.Equals("QueryStaticReportGroup") Then
                        ' Element Of Collection
                        myQueryGroup = New QueryStaticReportGroup(Me, myQueryGroupXmlNode)
                        ' A group whose own parse fails is dropped without notice. When every
                        ' group fails, the collection stays empty and InitialiseDocument treats
                        ' the document as invalid.
                        If myQueryGroup.IsValidDocument Then
                            ' Valid Report Document - Add To Collection
                            mvarQueryStaticReportGroups.Add(myQueryGroup)
                        End If
                    End If
                Next
            End If

            ' Returns the same instance on every call, so changes the caller makes to it persist
            ' in this report.
            Return mvarQueryStaticReportGroups

        End Get
    End Property

    ''' <summary>
    ''' QueryDocument Read Only Property 
    ''' </summary>
    ''' <value>Object Orion.XmlDocument</value>
    ''' <returns>Object Orion.XmlDocument</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property QueryDocument() As GarroTix.Orion.Core.CubePlayerXmlDocument
        Get
            ' Returns Nothing until InitialiseDocument has parsed a source or CreateXMLNode has
            ' built one.
            Return mvarQueryDocument
        End Get
    End Property

    ''' <summary>
    ''' Direction Property 
    ''' Layout Direction Of Report Groups
    ''' </summary>
    ''' <value>QueryDocumentDirection Enumeration</value>
    ''' <returns>QueryDocumentDirection Enumeration</returns>
    ''' <remarks></remarks>
    Public Property Direction() As QueryDocumentDirection
        Get
            Return mvarDirection
        End Get
        Set(ByVal Value As QueryDocumentDirection)
            ' Changes only the in-memory value. It is written to XML only when CreateXMLNode
            ' builds a new document.
            mvarDirection = Value
        End Set
    End Property

    ''' <summary>
    ''' StaticReport Class Property 
    ''' </summary>
    ''' <value>Read-Only</value>
    ''' <returns>StaticReport Class Instance</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StaticReport() As StaticReport
        Get
            Return mvarStaticReport
        End Get
    End Property

    ''' <summary>
    ''' Client Class Property 
    ''' </summary>
    ''' <value>Read-Only</value>
    ''' <returns>Client Class Instance Of Owner StaticReport</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Client() As Client
        Get
            ' Without an owning StaticReport there is no client, so Nothing is returned instead of
            ' failing.
            If Me.StaticReport Is Nothing Then
                Return Nothing
            Else
                Return Me.StaticReport.Client
            End If
        End Get
    End Property

    ''' <summary>
    ''' Setting this redirects later saves without reloading the document.
    ''' </summary>
    Public Overrides Property ItemFile() As String
        Get
            Return mvarItemFile
        End Get
        Set(ByVal value As String)
            mvarItemFile = value
        End Set
    End Property

    ''' <summary>
    ''' Stored without any check. InitialiseDocument replaces it from the root's location attribute
    ''' on every successful parse.
    ''' </summary>
    Public Overrides Property ItemLocation() As String
        Get
            Return mvarItemLocation
        End Get
        Set(ByVal value As String)
            mvarItemLocation = value
        End Set
    End Property

    '---------------------------------------------------------------------------------------
    ' Localization
    '---------------------------------
    Sub ResetLocalization() Implements Server.ILocalization.ResetLocalization
    End Sub

#End Region

#Region "Localization Properties"

    ''' <summary>
    ''' Builds the tooltip text once and caches it in mvarShortTooltip. The cache is rebuilt only
    ''' when it is empty, which happens when the main form reports a language different from
    ''' SelectedLanguage. Group or panel changes made after the first build therefore do not show up
    ''' until the next language change.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String

        Get
            Dim ObjQWC As System.Windows.Forms.Form
            Dim ObjProp As PropertyInfo
            Dim myObjValue As Object
            Dim myLanguage As LanguageEnum
            Dim ex As Exception
            Dim mvarPanelsCount As Integer
            Dim objPanel As QueryStaticReportPanel
            Dim objGroup As QueryStaticReportGroup

            Try

                ' The current language is read through reflection from an open form named
                ' "FormMain". If that form is not open, the item is Nothing, the next line throws,
                ' the Catch swallows the error, and the cached tooltip is used as it is.
                ObjQWC = Application.OpenForms.Item("FormMain")
                ObjProp = CType(ObjQWC.GetType.GetProperty("SelectedLanguage"), PropertyInfo)
                myObjValue = ObjProp.GetValue(ObjQWC, Nothing)
                ' The property value arrives as Object and is unboxed back to LanguageEnum.
                myLanguage = CType(CObj(myObjValue), LanguageEnum)
                If Not myLanguage = Me.SelectedLanguage Then

                    Me.SelectedLanguage = myLanguage
                    ' Switching the shared resource culture here means that later localized
                    ' lookups elsewhere use the culture of the language just chosen.
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture

                    ' Clearing the cache forces the text below to be rebuilt for the new language.
                    mvarShortTooltip = ""

                End If

            Catch ex

            End Try

            ' Only an empty cache is rebuilt. On a repeated call with the same language, the
            ' earlier text is returned unchanged.
            If mvarShortTooltip = "" Then

                '------------------------------------
                ' Localized Short Tooltip
                mvarShortTooltip = "Name        : " + ItemName

                ' Add Detail Connection Properties
                If (IsValidDocument) AndAlso _
                   (Me.QueryStaticReportGroups.Count > 0) Then

                    ' Scan Groups Count
                    mvarPanelsCount = 0
                    ' Reset so that, after the scan, objPanel holds the last panel visited. When
                    ' exactly one panel exists, that is the only panel.
                    objPanel = Nothing
                    ' Counts panels across all groups. For example, groups holding 3 and 1 panels
                    ' give mvarPanelsCount 4, which takes the "more than one" branch.
                    For Each objGroup In Me.QueryStaticReportGroups
                        If (Not objGroup.QueryStaticReportPanels Is Nothing) AndAlso _
                           (objGroup.QueryStaticReportPanels.Count > 0) Then
                            For Each objPanel In objGroup.QueryStaticReportPanels
                                mvarPanelsCount += 1
                            Next
                        End If
                    Next
                    ' Zero panels leave only the name line. One panel adds that panel's server,
                    ' database and cube. More than one adds the group and panel totals, so two
                    ' groups with 3 and 1 panels show "Groups : 2" and "Panels : 4".
                    Select Case mvarPanelsCount
                        Case 0
                            Return mvarShortTooltip
                        Case 1

                            ' Guards the single-panel branch in case the count and the captured
                            ' panel disagree.
                            If objPanel Is Nothing Then
                                Return mvarShortTooltip
                            End If
                            mvarShortTooltip = mvarShortTooltip + vbNewLine
                            mvarShortTooltip = mvarShortTooltip + "Server      : " + objPanel.ServerName + vbNewLine
                            mvarShortTooltip = mvarShortTooltip + "Database : " + objPanel.DatabaseName + vbNewLine
                            mvarShortTooltip = mvarShortTooltip + "Cube        : " + objPanel.CubeName

                        Case Is > 1

                            mvarShortTooltip = mvarShortTooltip + vbNewLine
                            mvarShortTooltip = mvarShortTooltip + "Groups     : " + Me.QueryStaticReportGroups.Count.ToString + vbNewLine
                            mvarShortTooltip = mvarShortTooltip + "Panels      : " + mvarPanelsCount.ToString

                    End Select

                End If

            End If

            Return mvarShortTooltip

        End Get

    End Property

    ' Selected Language
    Public Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)

            ' Acts only on a real change, so setting the same language keeps the current culture.
            If Not mvarSelectedLanguage = Value Then
                mvarSelectedLanguage = Value
                If mvarCulture Is Nothing Then
                    mvarCulture = Globalization.CultureInfo.CurrentCulture
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                End If
                ' CreateSpecificCulture with an empty name returns the invariant culture, which
                ' stands for English here. A language not listed keeps whatever culture was set
                ' before.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.English
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If

        End Set
    End Property

#End Region

#Region "Private Properties"

    ''' <summary>
    ''' Scoped to the assembly. The setter validates the element and, as a side effect of that
    ''' check, updates ItemName, but it never reparses the document.
    ''' </summary>
    Friend Property ClientElement() As XmlElement
        Get
            Return mvarClientElement
        End Get
        Set(ByVal Value As XmlElement)
            ' An invalid element is ignored, and the previous value stays.
            If Me.ValidateClientElement(Value) Then
                mvarClientElement = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' ItemRoot Property 
    ''' </summary>
    ''' <value>XmlElement</value>
    ''' <returns>XmlElement</returns>
    ''' <remarks>Baseed On Definition Of ItemRoot Byref Parent Object Updates Internal Object Variables And Collections</remarks>
    Public Property ItemRoot() As XmlElement
        Get

            Return mvarItemRoot

        End Get
        Set(ByVal Value As XmlElement)

            ' Stored first, but a successful InitialiseDocument below replaces it with the root
            ' element of the newly parsed copy. After a valid load, ItemRoot is therefore a
            ' different node from Value.
            mvarItemRoot = Value
            ' Makes Value the one-shot source for the reparse below, so no file is read.
            mvarLoadElement = Value
            ' Clears the old pointers first, so a parse that stops early does not leave them
            ' pointing into the previous document.
            mvarItemQueryStaticReportGroups = Nothing
            mvarItemComments = Nothing
            ' Emptying the collection is what makes the groups property rebuild group objects from
            ' the new XML during InitialiseDocument.
            Call Me.QueryStaticReportGroups.Clear()
            Call Me.InitialiseDocument()

        End Set
    End Property

#End Region

#Region "Private Methods"
    '---------------------------------------------------------------------------------------
    ' Procedure : InitialiseDocument
    ' DateTime  : 24.11.2006
    ' Purpose   : Reads, Validates And Parses Query Static Report Document ItemRoot XmlElement
    '---------------------------------------------------------------------------------------
    Private Sub InitialiseDocument()

        Dim myChildElement As XmlElement
        Dim myErrorInfo As VirtualErrorInfoBase
        Dim myRootNode As XmlNode
        Dim myGroupsRoot As QueryStaticReportGroups
        Dim myData As String
        Dim myNodeList As XmlNodeList
        Dim myFromElement As Boolean

        Try

            ' Starts out invalid. Every early Exit Sub, and any exception caught at the end,
            ' leaves the document marked invalid. Only the last step sets it to True.
            mvarIsValidDocument = False


            myErrorInfo = Nothing
            ' An element source takes priority over the file and is consumed here, so a second
            ' call in a row reads mvarItemFile instead.
            If Not mvarLoadElement Is Nothing Then
                myData = mvarLoadElement.OuterXml
                mvarLoadElement = Nothing
                myFromElement = True
            Else
                ' Empty content from the file helper is treated the same as a missing file by the
                ' check below.
                myData = XMLHelper.ReadFile(mvarItemFile, myErrorInfo)
            End If

            ' The read error is reported through Msg with the file path before giving up.
            If myData = "" Then
                ' Invalide Document File
                Msg(Me, Nothing, MsgType.ErrorReadingFile, New Object() {mvarItemFile})
                Exit Sub
            End If

            ' A new document replaces the previous one even when validation below then fails.
            ' QueryDocument is therefore never the old document after a reparse.
            mvarQueryDocument = New GarroTix.Orion.Core.CubePlayerXmlDocument
            ' With no resolver, loading cannot fetch external DTDs or entities named in the XML.
            mvarQueryDocument.XmlResolver = Nothing
            mvarQueryDocument.LoadXml(myData)
            ' An element's OuterXml carries no declaration, so one is added to make the saved file
            ' start like one created by CreateXMLNode.
            If myFromElement Then
                mvarQueryDocument.InsertBefore(mvarQueryDocument.CreateXmlDeclaration("1.0", "UTF-16", ""), mvarQueryDocument.DocumentElement)
            End If

            ' Cast ItemRoot Node
            myNodeList = mvarQueryDocument.GetElementsByTagName("QueryStaticReport")
            If myNodeList.Count <= 0 Then
                Exit Sub
            End If
            ' GetElementsByTagName searches all descendants in document order, so the first
            ' QueryStaticReport element found anywhere in the document is used.
            myRootNode = myNodeList.Item(0)

            If myRootNode.Name <> "QueryStaticReport" Then
                ' Invalid Document File
                Exit Sub
            End If

            ' Attribute positions matter here, not only names. name, location and Direction must
            ' be the first three attributes, in that order, or the document is rejected.
            If myRootNode.Attributes.Count < 3 Then
                ' Invalid Document File
                Exit Sub
            End If

            If Not myRootNode.Attributes.Item(0).Name.Equals("name") Then
                ' Invalid Document File
                Exit Sub
            End If

            If Not myRootNode.Attributes.Item(1).Name.Equals("location") Then
                ' Invalid Document File
                Exit Sub
            End If
            If Not myRootNode.Attributes.Item(2).Name.Equals("Direction") Then
                ' Invalid Document File
                Exit Sub
            End If

            ' Values are read only after the positional checks, so these lookups by name cannot
            ' return Nothing.
            mvarItemName = myRootNode.Attributes("name").Value
            mvarItemLocation = myRootNode.Attributes("location").Value

            If mvarItemName.Trim.Equals("") Then
                ' Invalid Document File
                Exit Sub
            End If
            If mvarItemLocation.Trim.Equals("") Then
                ' Invalid Document File
                Exit Sub
            End If

            ' description is optional and is picked up only when it is the fourth attribute.
            ' Otherwise the previous ItemDescription is kept.
            If myRootNode.Attributes.Count > 3 Then
                If myRootNode.Attributes.Item(3).Name = "description" Then
                    mvarItemDescription = myRootNode.Attributes("description").Value
                End If
            End If

            mvarItemRoot = CType(myRootNode, XmlElement)
            ' A root with no child nodes has neither groups nor comments, so it is rejected before
            ' any further work.
            If mvarItemRoot.ChildNodes.Count <= 0 Then
                ' Invalid Document File
                Exit Sub
            End If

            ' Matches the attribute text against the enum member names. Any other text, including
            ' a different letter case, falls back to Horizontal without an error.
            Select Case mvarItemRoot.Attributes("Direction").Value
                Case NameOf(QueryDocumentDirection.Horizontal)
                    mvarDirection = QueryDocumentDirection.Horizontal
                Case NameOf(QueryDocumentDirection.Vertical)
                    mvarDirection = QueryDocumentDirection.Vertical
                Case Else
                    mvarDirection = QueryDocumentDirection.Horizontal
            End Select

            If mvarItemName.Trim.Equals("") Then
                ' Invalid Document File
                Exit Sub
            End If


            '-------------------------------------------------------------------------
            ' Iterate XmlElement ChildNodes
            For Each myChildElement In mvarItemRoot.SelectNodes("*")
                ' When a name repeats, the last matching child element wins, because each match
                ' overwrites the pointer.
                Select Case myChildElement.Name
                    Case "QueryStaticReportGroups"
                        mvarItemQueryStaticReportGroups = myChildElement
                    Case "Comments"
                        mvarItemComments = myChildElement
                End Select
            Next

            ' A document must contain a groups element with at least one child node. Otherwise it
            ' stays invalid and nothing is saved.
            If mvarItemQueryStaticReportGroups Is Nothing Then
                ' Invalid Reports Document
                Exit Sub
            End If
            If mvarItemQueryStaticReportGroups.ChildNodes Is Nothing Then
                ' Invalid Reports Document
                Exit Sub
            End If
            If mvarItemQueryStaticReportGroups.ChildNodes.Count <= 0 Then
                ' Invalid Reports Document
                Exit Sub
            End If

            ' Reading the property runs the lazy load from mvarItemQueryStaticReportGroups set
            ' just above. This works only because callers that reparse clear the collection first.
            myGroupsRoot = Me.QueryStaticReportGroups
            If mvarQueryStaticReportGroups Is Nothing Then
                ' Empty Reports Document
                Exit Sub
            End If
            ' Zero groups means no child element parsed into a valid QueryStaticReportGroup, so
            ' the document stays invalid.
            If mvarQueryStaticReportGroups.Count <= 0 Then
                ' Empty Reports Document
                Exit Sub
            End If

            ' A missing Comments element is added with an empty CDATA child, so the ItemComments
            ' setter can later update it in place.
            If mvarItemComments Is Nothing Then
                '-------------------------------------------------------------------------
                ' Create Missing Comments Node
                mvarItemComments = mvarQueryDocument.CreateElement("Comments")
                mvarItemRoot.AppendChild(mvarItemComments)
                Dim myCData As XmlCDataSection = mvarQueryDocument.CreateCDataSection("")
                mvarItemComments.AppendChild(myCData)
            End If
            ' A successful load writes the document back to mvarItemFile whenever a file is
            ' set, even when nothing was added. SaveReport is not consulted here.
            If Not String.IsNullOrEmpty(mvarItemFile) Then
                ' The save happens before the valid flag is set. If it throws, the Catch below
                ' returns with IsValidDocument still False, even though parsing succeeded.
                QueryDocument.Save(mvarItemFile)
            End If

            '-------------------------------------------------------------------------
            ' OK Valid Document
            mvarIsValidDocument = True
            ' Releases the raw XML text, because from here on the parsed document holds the data.
            myData = Nothing

        Catch ex As Exception
            ' Any parse or save exception ends the load quietly. The caller can only see the
            ' failure through IsValidDocument.
            Return
        End Try

    End Sub ' InitialiseDocument

    '---------------------------------------------------------------------------------------
    ' Procedure : ValidateClientElement
    ' DateTime  : 3.2.2008
    ' Purpose   : Validates Client XmlElement As QueryStaticReport Node
    ' Arguments :
    ':
    '---------------------------------------------------------------------------------------
    '
    Private Function ValidateClientElement(ByVal MyNode As XmlElement) As Boolean

        ' The element name must match exactly, because the comparison is case-sensitive.
        If Not MyNode.Name = "QueryStaticReport" Then
            ' Invalide MyNode
            Return False
        End If

        ' Only two attributes are required here, and only the first is checked, so this check is
        ' looser than the one InitialiseDocument applies afterwards.
        If MyNode.Attributes.Count < 2 Then
            ' Invalide MyNode
            Return False
        End If

        If Not MyNode.Attributes.Item(0).Name.Equals("name") Then
            ' Invalide MyNode
            Return False
        End If

        ' Stores the name even though the call is only a check, so a failed validation with a
        ' blank name still overwrites ItemName.
        mvarItemName = MyNode.Attributes("name").Value
        If mvarItemName.Trim.Equals("") Then
            ' Invalide MyNode
            Return False
        End If

        Return True

    End Function

#End Region

#Region "Public Methods"
    '---------------------------------------------------------------------------------------
    ' Procedure : CreateXMLNode
    ' DateTime  : 3.2.2008
    ' Purpose   : Creates New XmlDOM Query Static Report Document Node
    ' Arguments :
    ':
    '---------------------------------------------------------------------------------------
    '
    Public Function CreateXMLNode() As Boolean
        ' Group numbers count only the groups actually written. Panel numbers restart at zero for
        ' each group. Both are used only to name unnamed items.
        Dim mvarQueryGroupSerial As Integer
        Dim mvarQueryPanelSerial As Integer
        Dim myElement As XmlElement
        Dim myComment As XmlCDataSection
        Dim hasValidDocument As Boolean
        Dim myGroup As QueryStaticReportGroup
        Dim myGroupsElement As XmlElement
        Dim myGroupElement As XmlElement
        Dim myPanelElement As XmlElement
        Dim myPanelsElement As XmlElement
        Dim myAxisElement As XmlElement
        Dim myAxisMembersElement As XmlElement
        Dim myPanel As QueryStaticReportPanel
        Dim myXmlDeclaration As XmlDeclaration

        Try

            mvarIsValidDocument = False

            '-------------------------------------------------------------------
            ' Create Panels Node
            hasValidDocument = False
            mvarQueryGroupSerial = 0
            mvarQueryPanelSerial = 0

            ' A new document is built only when none is loaded yet. With an existing document, the
            ' function falls through and returns False without changing anything.
            If QueryDocument Is Nothing Then
                If Not mvarQueryStaticReportGroups Is Nothing Then
                    If mvarQueryStaticReportGroups.Count > 0 Then

                        ' Looks for at least one group with panels. Groups without panels are
                        ' never written, so a report made only of them would have an empty groups
                        ' element.
                        For Each myGroup In mvarQueryStaticReportGroups
                            If Not myGroup.QueryStaticReportPanels Is Nothing Then
                                If myGroup.QueryStaticReportPanels.Count > 0 Then
                                    hasValidDocument = True
                                    Exit For
                                End If
                            End If
                        Next

                        ' Exit Try falls through to the end of the function with no Return, so a
                        ' Boolean False is returned.
                        If mvarItemName = "" Then Exit Try
                        If Not hasValidDocument Then Exit Try

                        '-------------------------------------------------------------------
                        ' Create Query Document
                        mvarQueryDocument = New GarroTix.Orion.Core.CubePlayerXmlDocument
                        ' The UTF-16 declaration matches the one InitialiseDocument adds when
                        ' loading from an element, so files from both paths start the same way.
                        myXmlDeclaration = mvarQueryDocument.CreateXmlDeclaration("1.0", "UTF-16", "")

                        '-------------------------------------------------------------------
                        ' Create and Set Reports Root Node
                        mvarItemRoot = QueryDocument.CreateElement("QueryStaticReport")
                        mvarItemRoot.SetAttribute("name", mvarItemName)
                        mvarItemRoot.SetAttribute("location", mvarItemLocation)
                        ' The text written must be one of the names matched in
                        ' InitialiseDocument's Direction Select. Anything else is read back as
                        ' Horizontal.
                        mvarItemRoot.SetAttribute("Direction", DeclaredName(Me.Direction))
                        mvarItemRoot.SetAttribute("description", mvarItemDescription)

                        ' Comments is appended before QueryStaticReportGroups, so it comes first
                        ' among the root's children in the saved file.
                        mvarItemComments = mvarQueryDocument.CreateElement("Comments")
                        mvarItemRoot.AppendChild(mvarItemComments)

                        Dim myCData As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection("")
                        mvarItemComments.AppendChild(myCData)

                        mvarQueryDocument.AppendChild(mvarItemRoot)
                        ' The root is appended first and the declaration is then inserted in front
                        ' of it, so the declaration ends up as the first node.
                        mvarQueryDocument.InsertBefore(myXmlDeclaration, mvarItemRoot)

                        '-------------------------------------------------------------------
                        ' Create and Set Groups Node
                        myGroupsElement = QueryDocument.CreateElement("QueryStaticReportGroups")
                        mvarItemRoot.AppendChild(myGroupsElement)

                        ' Example: unnamed groups A (2 panels), B (no panels) and C (1 panel) are
                        ' written as Group1 with Panel1 and Panel2, then Group2 with Panel1. B is
                        ' skipped and does not use up a number.
                        For Each myGroup In mvarQueryStaticReportGroups
                            If Not myGroup.QueryStaticReportPanels Is Nothing Then
                                If myGroup.QueryStaticReportPanels.Count > 0 Then

                                    ' Increment Query Group Serial Number
                                    mvarQueryGroupSerial += 1

                                    ' Create and Set Group Node
                                    myGroupElement = QueryDocument.CreateElement("QueryStaticReportGroup")
                                    If Not myGroup.ItemName = "" Then
                                        myGroupElement.SetAttribute("name", myGroup.ItemName)
                                    Else
                                        myGroupElement.SetAttribute("name", "Group" + mvarQueryGroupSerial.ToString)
                                    End If
                                    ' Each new group and panel is written with a Lag of "0" and an
                                    ' empty description. Only the names come from the in-memory
                                    ' objects.
                                    myGroupElement.SetAttribute("Lag", "0")
                                    myGroupsElement.AppendChild(myGroupElement)

                                    '-------------------------------------------------------------------
                                    ' Create and Set Panels Node
                                    myPanelsElement = QueryDocument.CreateElement("QueryStaticReportPanels")
                                    myGroupElement.AppendChild(myPanelsElement)

                                    mvarQueryPanelSerial = 0

                                    ' Each panel is written as a blank skeleton: an Unknown panel
                                    ' type, empty server, database, cube and count values, and
                                    ' empty CDATA sections. No connection or query data from the
                                    ' panel object is copied.
                                    For Each myPanel In myGroup.QueryStaticReportPanels

                                        ' Increment Query Panel Serial Number
                                        mvarQueryPanelSerial += 1

                                        ' Create and Panel Node
                                        myPanelElement = QueryDocument.CreateElement("QueryStaticReportPanel")
                                        If Not myPanel.ItemName = "" Then
                                            myPanelElement.SetAttribute("name", myPanel.ItemName)
                                        Else
                                            myPanelElement.SetAttribute("name", "Panel" + mvarQueryPanelSerial.ToString)
                                        End If
                                        myPanelElement.SetAttribute("description", "")
                                        myPanelElement.SetAttribute("Lag", "0")
                                        myPanelsElement.AppendChild(myPanelElement)

                                        ' Create And Set SubNodes
                                        ' PanelType
                                        myElement = QueryDocument.CreateElement("PanelType")
                                        myElement.SetAttribute("value", NameOf(QueryPanelTypeEnum.Unknown))
                                        myPanelElement.AppendChild(myElement)

                                        ' Server
                                        myElement = QueryDocument.CreateElement("Server")
                                        myElement.SetAttribute("name", "")
                                        myPanelElement.AppendChild(myElement)

                                        ' DataSource
                                        myElement = QueryDocument.CreateElement("datasourceinfo")
                                        myElement.SetAttribute("name", "")
                                        myPanelElement.AppendChild(myElement)

                                        ' Database
                                        myElement = QueryDocument.CreateElement("Database")
                                        myElement.SetAttribute("name", "")
                                        myPanelElement.AppendChild(myElement)

                                        ' Cube
                                        myElement = QueryDocument.CreateElement("Cube")
                                        myElement.SetAttribute("name", "")
                                        myPanelElement.AppendChild(myElement)

                                        ' MdxCommand
                                        myElement = QueryDocument.CreateElement("MdxCommand")
                                        myComment = QueryDocument.CreateCDataSection("")
                                        myElement.AppendChild(myComment)
                                        myPanelElement.AppendChild(myElement)

                                        ' FixedRowCount
                                        myElement = QueryDocument.CreateElement("FixedRowCount")
                                        myElement.SetAttribute("value", "")
                                        myPanelElement.AppendChild(myElement)

                                        ' FixedColumnCount
                                        myElement = QueryDocument.CreateElement("FixedColumnCount")
                                        myElement.SetAttribute("value", "")
                                        myPanelElement.AppendChild(myElement)

                                        'RowCount
                                        myElement = QueryDocument.CreateElement("RowCount")
                                        myElement.SetAttribute("value", "")
                                        myPanelElement.AppendChild(myElement)

                                        'ColumnCount
                                        myElement = QueryDocument.CreateElement("ColumnCount")
                                        myElement.SetAttribute("value", "")
                                        myPanelElement.AppendChild(myElement)

                                        'MeasuresAxisPosition
                                        myElement = QueryDocument.CreateElement("MeasuresAxisPosition")
                                        myElement.SetAttribute("value", "")
                                        myPanelElement.AppendChild(myElement)

                                        'MeasureNotSpecified
                                        myElement = QueryDocument.CreateElement("MeasureNotSpecified")
                                        myElement.SetAttribute("value", "")
                                        myPanelElement.AppendChild(myElement)

                                        ' Create And Set Axes Collections Nodes
                                        ' QueryRowAxis Element
                                        myAxisElement = QueryDocument.CreateElement("QueryRowAxis")

                                        ' QueryAxisMembers Element
                                        myAxisMembersElement = QueryDocument.CreateElement("QueryAxisMembers")
                                        myAxisElement.AppendChild(myAxisMembersElement)

                                        ' QueryAxisHeirarchies Element
                                        myAxisMembersElement = QueryDocument.CreateElement("QueryAxisHeirarchies")
                                        myAxisElement.AppendChild(myAxisMembersElement)

                                        ' Add Query Row Axis Element
                                        myPanelElement.AppendChild(myAxisElement)


                                        ' QueryColumnAxis Element
                                        myAxisElement = QueryDocument.CreateElement("QueryColumnAxis")

                                        ' QueryAxisMembers Element
                                        myAxisMembersElement = QueryDocument.CreateElement("QueryAxisMembers")
                                        myAxisElement.AppendChild(myAxisMembersElement)

                                        ' QueryAxisHeirarchies Element
                                        myAxisMembersElement = QueryDocument.CreateElement("QueryAxisHeirarchies")
                                        myAxisElement.AppendChild(myAxisMembersElement)

                                        ' Add Query Column Axis Element
                                        myPanelElement.AppendChild(myAxisElement)

                                        ' QueryFilterAxis Element
                                        myAxisElement = QueryDocument.CreateElement("QueryFilterAxis")

                                        ' QueryAxisMembers Element
                                        myAxisMembersElement = QueryDocument.CreateElement("QueryAxisMembers")
                                        myAxisElement.AppendChild(myAxisMembersElement)

                                        ' QueryAxisHeirarchies Element
                                        myAxisMembersElement = QueryDocument.CreateElement("QueryAxisHeirarchies")
                                        myAxisElement.AppendChild(myAxisMembersElement)

                                        ' Add Query Filter Axis Element
                                        myPanelElement.AppendChild(myAxisElement)

                                        ' QueryDataAxis Element
                                        myAxisElement = QueryDocument.CreateElement("QueryDataAxis")

                                        ' QueryAxisMembers Element
                                        myAxisMembersElement = QueryDocument.CreateElement("QueryAxisMembers")
                                        myAxisElement.AppendChild(myAxisMembersElement)

                                        ' Add Query Data Axis Element
                                        myPanelElement.AppendChild(myAxisElement)

                                        ' QueryMeasureAxis Element
                                        myAxisElement = QueryDocument.CreateElement("QueryMeasureAxis")

                                        ' QueryAxisMembers Element
                                        myAxisMembersElement = QueryDocument.CreateElement("QueryAxisMembers")
                                        myAxisElement.AppendChild(myAxisMembersElement)

                                        ' Add Query Measure Axis Element
                                        myPanelElement.AppendChild(myAxisElement)


                                        myElement = QueryDocument.CreateElement("QueryMeasuresStyles")
                                        myPanelElement.AppendChild(myElement)

                                        myElement = QueryDocument.CreateElement("QueryMembersStyles")
                                        myPanelElement.AppendChild(myElement)

                                        myElement = QueryDocument.CreateElement("Comments")
                                        myComment = QueryDocument.CreateCDataSection("")
                                        myElement.AppendChild(myComment)
                                        myPanelElement.AppendChild(myElement)

                                        myElement = QueryDocument.CreateElement("ExtendedConfiguration")
                                        myComment = QueryDocument.CreateCDataSection("")
                                        myElement.AppendChild(myComment)
                                        myPanelElement.AppendChild(myElement)


                                    Next

                                End If
                            End If

                        Next

                        ' Writes to mvarItemFile whatever SaveReport says. If this save throws,
                        ' the Catch below returns False.
                        QueryDocument.Save(mvarItemFile)

                        ' Clearing the in-memory groups and reparsing means the result reflects
                        ' the file just saved. With no load element set, InitialiseDocument reads
                        ' mvarItemFile, and the group objects are rebuilt from the skeleton.
                        Call Me.QueryStaticReportGroups.Clear()
                        Call Me.InitialiseDocument()

                        Return mvarIsValidDocument
                    End If
                End If
            End If

        Catch ex As Exception
            ' In a Boolean function, Nothing converts to False, so any exception during the build
            ' is reported simply as False.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Only this method and Rename honour SaveReport. The ItemComments setter, InitialiseDocument and
    ''' CreateXMLNode write the file directly. Any save error here is swallowed, so callers
    ''' cannot tell whether the write succeeded.
    ''' </summary>
    Public Sub SaveDocument()
        If Me.SaveReport Then
            Try
                ' Writes the current in-memory document, including edits made through ItemRoot or
                ' Rename, to the path ItemFile holds at the time of the call.
                Me.QueryDocument.Save(Me.ItemFile)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rename Method Renames Report Root XmlElement Name Attribute Value
    ''' </summary>
    ''' <param name="MyNewName">String Valid New Name Of Report Object</param>
    ''' <param name="MyErrorInfo">VirtualErrorInfoBase Implemented Instance By Reference</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function Rename(ByVal MyNewName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

        ' A rejected name returns False without touching MyErrorInfo, so the caller cannot tell
        ' which check failed.
        If MyNewName Is Nothing Then
            ' Error: InvalidParameterValueGeneric
            Return False
        End If
        If MyNewName = "" Then
            ' Error: InvalidParameterValueGeneric
            Return False
        End If

        ' The comparison ignores letter case, so renaming "Sales" to "SALES" is refused as an
        ' unchanged name.
        If Me.ItemName.ToUpper.Equals(MyNewName.ToUpper) Then
            ' Error : ItemExists
            Return False
        End If

        ' Exit Function returns the default value False when no document root has been parsed or
        ' built yet.
        If mvarItemRoot Is Nothing Then
            ' Error : FeatureDoNotExists
            Exit Function
        End If

        '---------------------------------------------------------------
        ' Try Renaming Report
        Try
            ' The attribute and ItemName are updated before the save. A save error returns
            ' False, while True is returned when saving is disabled.
            mvarItemRoot.SetAttribute("name", MyNewName)
            ' Updates the base name too, so ItemName and the root's name attribute stay in step
            ' after a successful rename.
            Me.ItemName = MyNewName
            If Me.SaveReport Then Me.QueryDocument.Save(Me.ItemFile)
            Return True
        Catch ex As Exception
            ' Error : UnknownSubSystem
        End Try

    End Function


    ''' <summary>
    ''' Returns the root element with its attributes and children as text, or an empty string when
    ''' no root exists. This text can be passed back in through the ItemRoot setter.
    ''' </summary>
    Public Function GetOuterXML() As String

        Dim myXML As String = ""
        If mvarItemRoot Is Nothing Then
            Return myXML
        End If

        myXML = mvarItemRoot.OuterXml

        Return myXML

    End Function
    ''' <summary>
    ''' Same as GetOuterXML, but returns only the root's children, without the QueryStaticReport tag
    ''' and its attributes.
    ''' </summary>
    Public Function GetInnerXML() As String

        Dim myXML As String = ""
        If mvarItemRoot Is Nothing Then
            Return myXML
        End If

        myXML = mvarItemRoot.InnerXml

        Return myXML

    End Function
#End Region

#Region "Public Overrides Methods"

    ''' <summary>
    ''' Comments are kept as a CDATA section that is the first child of the Comments element. Only
    ''' that section is read or written.
    ''' </summary>
    Public Overrides Property ItemComments() As String
        Get
            Dim myComments As String = ""
            Dim myCDataNode As XmlCDataSection


            If mvarItemComments Is Nothing Then
                Return myComments
            End If
            If mvarItemComments.ChildNodes Is Nothing Then
                Return myComments
            End If
            If mvarItemComments.ChildNodes.Count <= 0 Then
                Return myComments
            End If

            ' Only a CDATA first child is read. A text or element child at that position makes the
            ' getter return an empty string.
            If mvarItemComments.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                myCDataNode = CType(mvarItemComments.ChildNodes(0), XmlCDataSection)
                myComments = myCDataNode.Value
            End If

            ' The stored text is trimmed on read, while the setter stores it untrimmed. A value
            ' set with surrounding spaces therefore reads back without them.
            Return myComments.Trim

        End Get
        Set(ByVal value As String)

            Dim CDataSectionNode As XmlCDataSection

            ' Creating the element requires a loaded document and root. Each of the three branches
            ' saves to mvarItemFile immediately.
            If mvarItemComments Is Nothing Then

                ' Create Comments Node
                mvarItemComments = Me.QueryDocument.CreateElement("Comments")
                mvarItemRoot.AppendChild(mvarItemComments)

                CDataSectionNode = Me.QueryDocument.CreateCDataSection(value)
                mvarItemComments.AppendChild(CDataSectionNode)

                Me.QueryDocument.Save(mvarItemFile)

            ElseIf (mvarItemComments.ChildNodes Is Nothing) Or _
                   (mvarItemComments.ChildNodes.Count <= 0) Then

                CDataSectionNode = Me.QueryDocument.CreateCDataSection(value)
                mvarItemComments.AppendChild(CDataSectionNode)

                Me.QueryDocument.Save(mvarItemFile)

            ElseIf mvarItemComments.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then

                CDataSectionNode = CType(mvarItemComments.ChildNodes(0), XmlCDataSection)
                ' An existing CDATA section is overwritten in place. When the first child is of
                ' any other type, none of the branches applies: nothing changes and nothing is
                ' saved.
                CDataSectionNode.Value = value

                Me.QueryDocument.Save(mvarItemFile)

            End If

        End Set
    End Property

#End Region

End Class
