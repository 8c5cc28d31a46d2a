' Gives a query designer item that keeps its query in an XML file under the solution's Designers
' folder. The file holds the row, column, filter and data axes, the inner queries and the CP
' hierarchy sections. ParseAdditionalSettings reads those elements into fields, and
' BuildAdditionalSettings writes the same fields back under the same tag names. The MDX text is
' loaded lazily from the QueryCommand CDATA section, and every assignment saves the whole
' document. The cube, default measure, measures hierarchy name and selected cube view are each
' resolved on first use and cached. Tooltips are built once from localized labels padded to a
' common width.
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Globalization

Imports GarroTix.Strings

Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.CommonDefinitions
Imports GarroTix.Connectors.MSOlap80.Utility.ICOP_Utilities
Imports GarroTix.Connectors.MSOlap80.Utility.MkCast
Imports GarroTix.Connectors.MSOlap80.CommonDefinitions.MemberUniqueNameStyle
Imports GarroTix.Connectors.MSOlap80.CommonDefinitions.MemberNameStyle
Imports GarroTix.Connectors.MSOlap80.CommonErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Client
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DataAdapter
Imports GarroTix.Connectors.MSOlap80.Utility

Imports Microsoft.AnalysisServices.AdomdClient


Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization


#Region " Variable Decalrations "

    ''' <summary>
    ''' The four axis elements are set by ParseAdditionalSettings from QueryRowAxis,
    ''' QueryColumnAxis, QueryFilterAxis and QueryDataAxis, and they stay Nothing when the file
    ''' lacks that tag.
    ''' </summary>
    Dim mvarItemRowAxis As System.Xml.XmlElement
    Dim mvarItemColumnAxis As System.Xml.XmlElement
    Dim mvarItemFilterAxis As System.Xml.XmlElement
    Dim mvarItemDataAxis As System.Xml.XmlElement

    Dim mvarItemLocalCalculatedMembers As System.Xml.XmlElement
    Dim mvarItemLocalCalculatedSets As System.Xml.XmlElement

    ''' <summary>
    ''' These are created once in the constructor, one per axis, so their properties never return
    ''' Nothing, except RowParserObjects while no cube can be resolved.
    ''' </summary>
    Dim mvarRowParserObjects As ParserObjects
    Dim mvarColumnParserObjects As ParserObjects
    Dim mvarFilterParserObjects As ParserObjects
    Dim mvarDataParserObjects As ParserObjects

    Dim mvarRowParserFunctions As ParserFunctions
    Dim mvarColumnParserFunctions As ParserFunctions

    ''' <summary>
    ''' Lazily recreated by MissingMembers if it is ever Nothing.
    ''' </summary>
    Dim mvarMissingMembers As StringCollection

    ''' <summary>
    ''' When True, the next MdxCommand read goes through ProcessMDX, and ProcessMDX resets this to
    ''' False.
    ''' </summary>
    Dim needsProcessing As Boolean = False

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The base constructor runs first with the solution and item file, then the per-axis parser
    ''' collections and the missing-member list are created empty.
    ''' </summary>
    Public Sub New(ByRef MySolution As Solution, ByVal MyItemFile As String)
        MyBase.New(MySolution, MyItemFile)
        mvarObjectType = ObjectTypeEnum.QueryDesigner

        mvarRowParserObjects = New ParserObjects(True, True)
        mvarColumnParserObjects = New ParserObjects(True, True)
        mvarFilterParserObjects = New ParserObjects(True, True)
        mvarDataParserObjects = New ParserObjects(True, True)
        mvarRowParserFunctions = New ParserFunctions
        mvarColumnParserFunctions = New ParserFunctions
        mvarMissingMembers = New StringCollection
    End Sub

    ''' <summary>
    ''' A designer file is read by Init (loaded and parsed into the designer's fields) on either
    ''' version path; the base routine reads only an editor's query text. As for an editor, the
    ''' settings the file lacks (TableOperationsListPacked, ...) are then added with their defaults.
    ''' </summary>
    Protected Overrides Sub InitialiseDocument()
        Init()
        ' A missing file leaves no document: the designer stays invalid, as Init leaves it.
        If mvarQueryDocument Is Nothing Then Exit Sub
        ReadQueryConfiguration()
        ' ChangeConnection rewrites the connection elements of the document Init built.
        mvarItemServer = CType(QueryDocument.DocumentElement.GetElementsByTagName("Server").Item(0), System.Xml.XmlElement)
        mvarItemDatabase = CType(QueryDocument.DocumentElement.GetElementsByTagName("Database").Item(0), System.Xml.XmlElement)
        mvarItemCube = CType(QueryDocument.DocumentElement.GetElementsByTagName("Cube").Item(0), System.Xml.XmlElement)
        ' MdxCommand writes its query into the document's QueryCommand section (Init read it into
        ' a section of its own, so the file kept the query it was opened with).
        mvarItemMdxCommandCData = CType(QueryDocument.DocumentElement.GetElementsByTagName("QueryCommand").Item(0).FirstChild, System.Xml.XmlCDataSection)
    End Sub

#End Region

#Region " Methods "

    Private Const CP_PARENT_MEMBERS As String = "CPParentMembers"
    Private Const CP_PARENT_MEMBER As String = "CPParentMember"

    ''' <summary>
    ''' Backing field for IamNewDesigner; it only changes through that property's setter.
    ''' </summary>
    Private bIamNewDesigner As Boolean = False
    Private mvarCachedCubeViewTemp As CubeView
    Private mvarCachedCubeView As CubeView
    Private mvarSelectedCubeViewKey As String
    Private mvarSelectedCubeViewGUID As Guid
    Private mvarSelectedCubeView As CubeView

    Private mvarLastMemberSearchRstriction As String = ""

    Public Property LastMemberSearchRstriction() As String
        Get
            Return mvarLastMemberSearchRstriction
        End Get
        Set(ByVal value As String)
            mvarLastMemberSearchRstriction = value
        End Set
    End Property

    Public canceldByUser As Boolean = False

    Private mvarUseDimensionMeasureCompatibility As Boolean

    ''' <summary>
    ''' Each read with a pending temporary view promotes it to the cached view. If the cube already
    ''' lists a view with the same GUID, both fields are cleared and Nothing is returned, so the
    ''' cached view is returned only while the cube does not contain it. Without a pending view, the
    ''' last cached value is returned unchanged.
    ''' </summary>
    Public ReadOnly Property CachedCubeView() As CubeView
        Get
            If mvarCachedCubeViewTemp IsNot Nothing Then
                mvarCachedCubeView = mvarCachedCubeViewTemp
                For Each p As CubeView In Cube.CubeViews
                    If p.GUID = mvarCachedCubeViewTemp.GUID Then
                        mvarCachedCubeView = Nothing
                        mvarCachedCubeViewTemp = Nothing
                    End If
                Next
            End If
            Return mvarCachedCubeView
        End Get
    End Property
    ''' <summary>
    ''' Resolved once and then memoized until set. The order is: the cube's own instance of the
    ''' cached view's GUID if listed, otherwise the cached object itself. Without a cached view it
    ''' uses the view stored under mvarSelectedCubeViewKey, and finally the cube views' own
    ''' SelectedCubeView.
    ''' </summary>
    Public Property SelectedCubeView() As CubeView
        Get
            If mvarSelectedCubeView Is Nothing Then
                If Me.CachedCubeView IsNot Nothing Then
                    If Cube.CubeViews.Contains(mvarCachedCubeView.GUID) Then
                        mvarSelectedCubeView = Cube.CubeViews(mvarCachedCubeView.GUID)
                    Else
                        mvarSelectedCubeView = Me.CachedCubeView
                    End If
                Else
                    If Cube.CubeViews.Contains(mvarSelectedCubeViewKey) Then
                        mvarSelectedCubeView = Cube.CubeViews(mvarSelectedCubeViewKey)
                    Else
                        mvarSelectedCubeView = Cube.CubeViews.SelectedCubeView
                    End If
                End If
            End If
            Return mvarSelectedCubeView
        End Get
        Set(ByVal value As CubeView)
            mvarSelectedCubeView = value
        End Set
    End Property

    Public Property UseDimensionMeasureCompatibility() As Boolean
        Get
            Return mvarUseDimensionMeasureCompatibility
        End Get
        Set(ByVal value As Boolean)
            mvarUseDimensionMeasureCompatibility = value
        End Set
    End Property


    Public Property IamNewDesigner() As Boolean
        Get
            Return bIamNewDesigner
        End Get
        Set(ByVal value As Boolean)
            bIamNewDesigner = value
        End Set
    End Property

    ''' <summary>
    ''' Reading Cube here may contact the server on first use; without a cube this returns Nothing,
    ''' unlike the other three axis getters.
    ''' </summary>
    Public ReadOnly Property RowParserObjects() As ParserObjects
        Get
            If Me.Cube Is Nothing Then Return Nothing
            Return mvarRowParserObjects
        End Get
    End Property

    Public ReadOnly Property ColumnParserObjects() As ParserObjects
        Get
            Return mvarColumnParserObjects
        End Get
    End Property

    Public ReadOnly Property FilterParserObjects() As ParserObjects
        Get
            Return mvarFilterParserObjects
        End Get
    End Property

    Public ReadOnly Property DataParserObjects() As ParserObjects
        Get
            Return mvarDataParserObjects
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The getter always rebuilds the path from the project location, solution name and item name.
    ''' For example, location P, solution S and item Q give P\S\Designers\Q.designer-cfg, so the
    ''' value stored by the setter does not change what is returned here.
    ''' </summary>
    Public Overrides Property ItemFile() As String
        Get
            Dim mvarItemFile As String
            'This is PARTIALLY overridden value
            Dim PartLocation As String
            PartLocation = Me.Project.ItemLocation & "\"
            PartLocation &= Me.Solution.ItemName & "\"
            mvarItemFile = PartLocation
            mvarItemFile &= "Designers\"
            mvarItemFile &= Me.ItemName
            mvarItemFile &= ".designer-cfg"
            Return mvarItemFile
        End Get
        Set(ByVal value As String)
            mvarItemFile = value
        End Set
    End Property

    ''' <summary>
    ''' Same folder as ItemFile without the file name; location P and solution S give P\S\Designers.
    ''' </summary>
    Public Overrides Property ItemLocation() As String
        Get
            Dim mvarItemLocation As String
            'This is PARTIALLY overridden value
            Dim PartLocation As String
            PartLocation = Me.Project.ItemLocation & "\"
            PartLocation &= Me.Solution.ItemName & "\"
            mvarItemLocation = PartLocation
            mvarItemLocation &= "Designers"
            Return mvarItemLocation
        End Get
        Set(ByVal value As String)
            mvarItemLocation = value
        End Set
    End Property


    ''' <summary>
    ''' Needs mvarItemMdxCommandCData, which InitialiseDocument sets, before the first read.
    ''' </summary>
    Public Overrides Property MdxCommand() As String
        Get
            'Executes when MdxCOmmand get used for the first time
            If String.IsNullOrEmpty(MyBase.MdxCommand) Then
                ' While the base value is empty the CDATA text is re-read and converted on every
                ' get, so an empty stored query is never cached.
                Dim mdx As String = ""
                mdx = mvarItemMdxCommandCData.Value
                MyBase.MdxCommand = XMLHelper.Xml2String(mdx)
            End If
            ' ProcessMDX returns its input unchanged and clears the flag, so only the first read
            ' after the flag is set takes this branch.
            If needsProcessing Then
                Return ProcessMDX(MyBase.MdxCommand)
            Else
                Return MyBase.MdxCommand
            End If
        End Get
        Set(ByVal value As String)
            ' Every assignment clears the short tooltip, creates the CDATA section in the
            ' QueryCommand element if it is missing, and saves the whole query document to ItemFile.
            MyBase.MdxCommand = value

            mvarShortTooltip = ""
            If mvarItemMdxCommandCData Is Nothing Then
                ' The section is created with placeholder text, which the assignment below
                ' overwrites. It is appended to the first QueryCommand element, which must already
                ' exist in the document.
                mvarItemMdxCommandCData = QueryDocument.CreateCDataSection("QueryCommand")
                QueryDocument.DocumentElement.GetElementsByTagName("QueryCommand").Item(0).AppendChild(mvarItemMdxCommandCData)
            End If
            mvarItemMdxCommandCData.Value = MyBase.MdxCommand

            ' Each assignment is a file write to the path ItemFile builds.
            QueryDocument.Save(Me.ItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Every read clears mvarLastErrorInfo. After the first successful lookup, the cached cube is
    ''' returned without contacting the server. If there is no Client or the lookup fails, Nothing
    ''' is returned, the lookup's error info stays in mvarLastErrorInfo, and the next read tries
    ''' again.
    ''' </summary>
    Public Overrides ReadOnly Property Cube() As Server.Cube
        Get
            mvarLastErrorInfo = Nothing
            If mvarCube IsNot Nothing Then Return mvarCube
            If Me.Client IsNot Nothing Then
                mvarCube = Me.Client.InteropAdomdServerClient.Cube(mvarServerName, mvarDatabaseName, mvarCubeName, mvarLastErrorInfo, True, Nothing)
            End If
            If mvarCube IsNot Nothing Then Return mvarCube
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reading Me.Cube first is what fills mvarCube before it is dereferenced below.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultMeasure() As Server.Measure
        Get
            If Me.Cube Is Nothing Then Return Nothing
            If mvarDefaultMeasure IsNot Nothing Then Return mvarDefaultMeasure
            If mvarCube.Measures Is Nothing Then Return Nothing
            If mvarCube.Measures.Count <= 0 Then Return Nothing
            ' The cube's own default measure is returned without being cached. Only the first
            ' measure flagged MemberDefault is stored in mvarDefaultMeasure.
            If mvarCube.DefaultMeasure IsNot Nothing Then Return mvarCube.DefaultMeasure
            For Each mvarMeasure As Server.Measure In mvarCube.Measures
                If mvarMeasure.MemberDefault Then
                    mvarDefaultMeasure = mvarMeasure
                    Exit For
                End If
            Next
            If mvarDefaultMeasure IsNot Nothing Then Return mvarDefaultMeasure
            Return Nothing
        End Get
    End Property


    Public ReadOnly Property ItemRowAxis() As System.Xml.XmlElement
        Get
            Return mvarItemRowAxis
        End Get
    End Property
    Public ReadOnly Property ItemColumnAxis() As System.Xml.XmlElement
        Get
            Return mvarItemColumnAxis
        End Get
    End Property
    Public ReadOnly Property ItemFilterAxis() As System.Xml.XmlElement
        Get
            Return mvarItemFilterAxis
        End Get
    End Property
    Public ReadOnly Property ItemDataAxis() As System.Xml.XmlElement
        Get
            Return mvarItemDataAxis
        End Get
    End Property

    ''' <summary>
    ''' Built only while empty, with fixed English labels; later changes to names or timings do not
    ''' show until the field is cleared.
    ''' </summary>
    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            If mvarLongTooltip = "" Then
                mvarLongTooltip &= "Name       : " & ItemName & vbNewLine
                mvarLongTooltip &= "Server      : " & mvarServerName & vbNewLine
                mvarLongTooltip &= "Database" & " : " & mvarDatabaseName & vbNewLine
                mvarLongTooltip &= "Cube" & "        : " & mvarCubeName & vbNewLine
                mvarLongTooltip &= "--------------------------------------------" & vbNewLine
                mvarLongTooltip &= "Parse time" & " : " & mvarQueryParseTime.ToString & vbNewLine
                mvarLongTooltip &= "Execution time" & " : " & mvarQueryExecutionTime.ToString & vbNewLine
                mvarLongTooltip &= "Prepare time" & " : " & mvarQueryPrepareGridTime.ToString & vbNewLine
                mvarLongTooltip &= "Display time" & " : " & mvarQueryDisplayTime.ToString & vbNewLine
                mvarLongTooltip &= "Prepare Data time" & " : " & mvarQueryPrepareDataTime.ToString
            End If
            Return mvarLongTooltip
        End Get
    End Property
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            ' Reads SelectedLanguage by reflection from the open form named FormMain. On a change
            ' it adopts the language, applies the culture to the localization resources and clears
            ' the cached tooltip so it is rebuilt below. Any failure, such as the form not being
            ' open, is swallowed and the current tooltip is kept.
            Try
                'this is fix for changing language of looks window 
                'and changes in tooltip from  looks window because new langugae
                Dim frm As System.Windows.Forms.Form = Application.OpenForms.Item("FormMain")
                Dim pi As PropertyInfo = frm.GetType.GetProperty("SelectedLanguage")
                Dim o As Object = pi.GetValue(frm, Nothing)
                Dim mySel As LanguageEnum = CType(o, LanguageEnum)
                If mySel <> Me.SelectedLanguage Then
                    Me.SelectedLanguage = mySel
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception

            End Try

            If mvarShortTooltip = "" Then
                Dim myTextes() As String = ReturnCorrectedToolTipTExt()

                ' Localized labels are used only when exactly nine texts come back. Any other
                ' count falls back to the English layout, for example when a resource text itself
                ' contains the separator.
                If myTextes.Length = 9 Then
                    mvarShortTooltip &= myTextes(0) & ": " & ItemName & vbNewLine
                    mvarShortTooltip &= myTextes(1) & ": " & mvarServerName & vbNewLine
                    mvarShortTooltip &= myTextes(2) & ": " & mvarDatabaseName & vbNewLine
                    mvarShortTooltip &= myTextes(3) & ": " & mvarCubeName & vbNewLine
                    mvarShortTooltip &= "--------------------------------------------" & vbNewLine
                    mvarShortTooltip &= myTextes(4) & ": " & mvarQueryParseTime.ToString & vbNewLine
                    mvarShortTooltip &= myTextes(5) & ": " & mvarQueryExecutionTime.ToString & vbNewLine
                    mvarShortTooltip &= myTextes(6) & ": " & mvarQueryPrepareGridTime.ToString & vbNewLine
                    mvarShortTooltip &= myTextes(7) & ": " & mvarQueryDisplayTime.ToString & vbNewLine
                    mvarShortTooltip &= myTextes(8) & ": " & mvarQueryPrepareDataTime.ToString
                Else
                    mvarShortTooltip &= "Name       : " & ItemName & vbNewLine
                    mvarShortTooltip &= "Server      : " & mvarServerName & vbNewLine
                    mvarShortTooltip &= "Database" & " : " & mvarDatabaseName & vbNewLine
                    mvarShortTooltip &= "Cube" & "        : " & mvarCubeName & vbNewLine
                    mvarShortTooltip &= "--------------------------------------------" & vbNewLine
                    mvarShortTooltip &= "Parse time" & " : " & mvarQueryParseTime.ToString & vbNewLine
                    mvarShortTooltip &= "Execution time" & " : " & mvarQueryExecutionTime.ToString & vbNewLine
                    mvarShortTooltip &= "Prepare time" & " : " & mvarQueryPrepareGridTime.ToString & vbNewLine
                    mvarShortTooltip &= "Display time" & " : " & mvarQueryDisplayTime.ToString & vbNewLine
                    mvarShortTooltip &= "Prepare Data time" & " : " & mvarQueryPrepareDataTime.ToString
                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' The nine resource labels are joined with "||", split again, and each is padded with two
    ''' spaces plus the length difference to the longest label. The colons then line up: with Name
    ''' (4) and Database (8), Name gets 6 spaces and Database 2, both reaching 10 characters.
    ''' </summary>
    Private Function ReturnCorrectedToolTipTExt() As String()
        Dim myTexts() As String
        Dim myEmpty As Integer
        Dim myEmptyString As String

        Try
            Dim myText As String = My.Resources.CubePlayerLocalization.Z00001_NAME & "||" & _
                                   My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME & "||" & _
                                   My.Resources.CubePlayerLocalization.Z00001_DATABASE_NAME & "||" & _
                                   My.Resources.CubePlayerLocalization.Z00001_CUBE_NAME & "||" & _
                                   My.Resources.CubePlayerLocalization.Z00002_PARSE_TIME & "||" & _
                                   My.Resources.CubePlayerLocalization.Z00002_EXECUTION_TIME & "||" & _
                                   My.Resources.CubePlayerLocalization.Z00002_PREPARE_TIME & "||" & _
                                   My.Resources.CubePlayerLocalization.Z00002_DISPLAY_TIME & "||" & _
                                   My.Resources.CubePlayerLocalization.Z00002_PREPARE_TIME_DATA
            Dim myLongestString As String = ""
            myTexts = Split(myText, "||")
            For Each text As String In myTexts
                ' With >=, ties go to the later label, which does not change the padding since the
                ' lengths are equal.
                If text.Length >= myLongestString.Length Then
                    myLongestString = text
                End If

            Next
            myEmpty = 0
            myEmptyString = ""

            For i As Integer = 0 To myTexts.Length - 1
                myEmpty = myLongestString.Length - myTexts(i).Length
                myEmptyString = "  "
                For j As Integer = 0 To myEmpty - 1
                    myEmptyString &= " "
                Next
                myTexts(i) &= myEmptyString
            Next

        Catch ex As Exception

        End Try

        Return myTexts
    End Function

    Public Sub ResetLocalization() Implements Server.ILocalization.ResetLocalization

    End Sub

    'localization    
    Private mvarSelectedLanguage As LanguageEnum = 0
    Private mvarCulture As CultureInfo

    ''' <summary>
    ''' Setting the current value does nothing. Otherwise the language is mapped to a specific
    ''' culture, and an empty name gives the invariant culture. A language not listed keeps the
    ''' previous culture, which is the invariant one if none was set before.
    ''' </summary>
    Public Property SelectedLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)

            If mvarSelectedLanguage = value Then Exit Property
            mvarSelectedLanguage = value


            If mvarCulture Is Nothing Then
                mvarCulture = CultureInfo.CurrentCulture
                mvarCulture = CultureInfo.CreateSpecificCulture("") 'is invarian language EN
            End If

            Select Case mvarSelectedLanguage
                Case LanguageEnum.English
                    mvarCulture = CultureInfo.CreateSpecificCulture("")
                Case LanguageEnum.Croatian
                    mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                Case LanguageEnum.French
                    mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                Case LanguageEnum.German
                    mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                Case LanguageEnum.Spanish
                    mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
            End Select
        End Set
    End Property

    ' Description   :   collection of missing member uniquenames
    Public ReadOnly Property MissingMembers() As StringCollection
        Get
            If mvarMissingMembers Is Nothing Then mvarMissingMembers = New StringCollection
            Return mvarMissingMembers
        End Get
    End Property

    ''' <summary>
    ''' All three connection names must be non-null and contain something other than white space;
    ''' e.g. a cube name of "  " makes the designer non-executable.
    ''' </summary>
    Public Overrides ReadOnly Property IsExecutable() As Boolean
        Get
            If Me.ServerName Is Nothing Then Return False
            If Me.DatabaseName Is Nothing Then Return False
            If Me.CubeName Is Nothing Then Return False
            If Me.ServerName.Trim.Length <= 0 Then Return False
            If Me.DatabaseName.Trim.Length <= 0 Then Return False
            If Me.CubeName.Trim.Length <= 0 Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The text passes through unchanged; clearing the flag makes later MdxCommand reads return the
    ''' base value directly.
    ''' </summary>
    Public Function ProcessMDX(ByVal mdx As String) As String
        needsProcessing = False
        Return mdx
    End Function

    ''' <summary>
    ''' Writes the seven designer sections under the same tag names ParseAdditionalSettings looks
    ''' up. The inner queries use the default "false" for UseInnerQuery, and both CP hierarchy
    ''' sections use it for UseGenerate; the returned document is passed through each call in turn.
    ''' </summary>
    Public Overrides Function BuildAdditionalSettings(ByVal document As Garrotix.Orion.Core.CubePlayerXmlDocument, ByVal rootElement As System.Xml.XmlElement) As Garrotix.Orion.Core.CubePlayerXmlDocument
        document = CreateDocElement(document, rootElement, mvarItemRowAxis, "QueryRowAxis", Nothing, Nothing, Nothing)
        document = CreateDocElement(document, rootElement, mvarItemColumnAxis, "QueryColumnAxis", Nothing, Nothing, Nothing)
        document = CreateDocElement(document, rootElement, mvarItemFilterAxis, "QueryFilterAxis", Nothing, Nothing, Nothing)
        document = CreateDocElement(document, rootElement, mvarItemDataAxis, "QueryDataAxis", Nothing, Nothing, Nothing)
        document = CreateDocElement(document, rootElement, mvarItemDesignerInnerQueries, "InnerQueries", "false", "UseInnerQuery", Nothing)
        document = CreateDocElement(document, rootElement, mvarItemRowCPHeirarchies, "RowCPHeirarchies", "false", "UseGenerate", Nothing)
        document = CreateDocElement(document, rootElement, mvarItemColumnCPHeirarchies, "ColumnCPHeirarchies", "false", "UseGenerate", Nothing)
        Return document
    End Function

    ''' <summary>
    ''' GetElementsByTagName searches all descendants of the root, so the first matching element
    ''' anywhere is taken. A missing tag yields Nothing for that field.
    ''' </summary>
    Protected Overrides Sub ParseAdditionalSettings(ByVal rootElement As System.Xml.XmlElement)
        mvarItemRowAxis = rootElement.GetElementsByTagName("QueryRowAxis").Item(0)
        mvarItemColumnAxis = rootElement.GetElementsByTagName("QueryColumnAxis").Item(0)
        mvarItemFilterAxis = rootElement.GetElementsByTagName("QueryFilterAxis").Item(0)
        mvarItemDataAxis = rootElement.GetElementsByTagName("QueryDataAxis").Item(0)
        mvarItemDesignerInnerQueries = rootElement.GetElementsByTagName("InnerQueries").Item(0)
        mvarItemRowCPHeirarchies = rootElement.GetElementsByTagName("RowCPHeirarchies").Item(0)
        mvarItemColumnCPHeirarchies = rootElement.GetElementsByTagName("ColumnCPHeirarchies").Item(0)
    End Sub

    ''' <summary>
    ''' The setter stores the given list itself, which may be Nothing, and the getter then replaces
    ''' it with a new empty list on the next read.
    ''' </summary>
    Public mvarTableOperationsList As New List(Of String)
    Public Property TableOperationsList() As List(Of String)
        Get
            If mvarTableOperationsList Is Nothing Then mvarTableOperationsList = New List(Of String)
            Return mvarTableOperationsList
        End Get
        Set(ByVal value As List(Of String))
            If mvarTableOperationsList Is Nothing Then mvarTableOperationsList = New List(Of String)
            mvarTableOperationsList = value
        End Set
    End Property


    Private WhatToDoForAll As Boolean = False
    Private FirstGetMember As Boolean = True
    Private bGetMember As Boolean = False
    Private mvarMeasuresHUn As String = ""

    ''' <summary>
    ''' Only the first assignment takes effect, because FirstGetMember is cleared then. Later
    ''' assignments are ignored, and the getter returns False until that first assignment.
    ''' </summary>
    Private Property DoForAll() As Boolean
        Get
            Return bGetMember
        End Get

        Set(ByVal value As Boolean)
            If FirstGetMember Then
                bGetMember = value
                FirstGetMember = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Takes the first dimension of Measure type and also stores its unique name in measuresHUn. It
    ''' returns an empty string when the cube has none.
    ''' </summary>
    Private Function FindMeasureHierarchyUniqueName(ByVal c As Server.Cube) As String
        For Each d As Server.Dimension In c.Dimensions
            If d.DimensionType = AdomdInterop.Server.DimensionTypeEnum.Measure Then
                measuresHUn = d.UniqueName
                Return d.UniqueName

            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' When nothing is stored and a cube is available, the lookup runs on each read. If it finds no
    ''' measure dimension, the getter falls back to [Measures], so callers always get a non-empty
    ''' name.
    ''' </summary>
    Public Property measuresHUn() As String
        Get
            If String.IsNullOrEmpty(mvarMeasuresHUn) AndAlso Me.Cube IsNot Nothing Then
                FindMeasureHierarchyUniqueName(Me.Cube)
            End If
            If String.IsNullOrEmpty(mvarMeasuresHUn) Then Return "[Measures]"
            Return mvarMeasuresHUn

        End Get
        Set(ByVal value As String)
            mvarMeasuresHUn = value
        End Set
    End Property

    '--- Credits for parent-Child P ---
    Private mvarItemRowCPHeirarchies As System.Xml.XmlElement
    ''' <summary>
    ''' The row and column CP hierarchy elements are read and written under RowCPHeirarchies and
    ''' ColumnCPHeirarchies by the parse and build methods above.
    ''' </summary>
    Private mvarItemColumnCPHeirarchies As System.Xml.XmlElement
    Private mvarUseRowGenerate As Boolean
    Private mvarUseColumnGenerate As Boolean
    '--- UseInnerQuery ---
    Private mvarItemDesignerInnerQueries As System.Xml.XmlElement
    Private mvarUseInnerQuery As Boolean
    Private mvarInnerQueries As DesignerInnerQueries

End Class
