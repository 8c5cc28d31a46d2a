' Loads, edits and saves a query editor's configuration held in an XML file, and adapts it to a
' cube connection and the user's language. InitialiseDocument parses the file, checks the required
' QueryEditor structure and keeps a reference to each known child element, so the typed properties
' here and in QueryBase read and write those elements in place and then save the whole document.
' The Paste overloads copy display, graph, exception and extended settings from other query items
' into this one. ChangeConnection rewrites server, database and cube names in the editor and in
' its parameters. The cube, default measure and tooltip getters cache their results in fields
' shared with the base class.
Option Explicit On
Option Strict Off

Imports System.Xml

Imports System.IO

Imports GarroTix.Windows.Forms
Imports GarroTix.Orion
Imports GarroTix.Common

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Utility

Imports GarroTix.Connectors.MSOlap80.Constants


''' <summary>
''' Most state lives in base-class mvar fields that InitialiseDocument fills from the file; the
''' element references it keeps are what the property setters below modify before saving.
''' </summary>
Public Class QueryEditor
    Inherits QueryBase
    Implements Server.ILocalization

    Private mvarRunWithParameters As Boolean = False


    Private mvarInclude As Boolean = True
    Public IsMDXeditor As Boolean = False
    Public OLDMDX As String = ""
    Public NEWMDX As String = ""
    Public IsMDXchanged As Boolean = False
    ''' <summary>
    ''' Refreshed on each cube fetch from the client's own canceldByUser flag. It is reset to False
    ''' just before the fetch, so a value left by an earlier attempt never survives a new one.
    ''' </summary>
    Public canceldByUser As Boolean = False

    ''' <summary>
    ''' Has an empty body. The tooltip getters refresh localization themselves by comparing the main
    ''' form's language on every read.
    ''' </summary>
    Public Sub ResetLocalization() Implements Server.ILocalization.ResetLocalization

    End Sub

    ''' <summary>
    ''' The path passed here ends up in mvarItemFile, which is what InitialiseDocument reads. The
    ''' ItemFile getter ignores it and builds its own path.
    ''' </summary>
    Public Sub New(ByRef MySolution As Solution, ByVal MyItemFile As String)
        MyBase.New(MySolution, MyItemFile)
        Me.mvarObjectType = ObjectTypeEnum.QueryEditor
    End Sub

    ''' <summary>
    ''' The getter ignores the stored value and always derives the path from the project folder, the
    ''' solution name and ItemName. Example: project folder X:\Proj, solution Sales and item Q1 give
    ''' X:\Proj\Sales\Editors\Q1.editor-cfg. The setter only updates mvarItemFile, the path that
    ''' InitialiseDocument reads and that AkString and ChangeConnection save to.
    ''' </summary>
    Public Overrides Property ItemFile() As String
        Get
            ' SetItem File here based on solution etc.
            Dim toReturn As String

            toReturn = Project.ItemLocation & "\"
            toReturn &= mvarSolution.ItemName & "\"
            toReturn &= "Editors\"
            toReturn &= ItemName & ".editor-cfg"
            Return toReturn
        End Get
        Set(ByVal Value As String)
            mvarItemFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Same folder as ItemFile without the file name. InitialiseDocument writes the same value into
    ''' mvarItemLocation, so the getter and the field agree after loading.
    ''' </summary>
    Public Overrides Property ItemLocation() As String
        Get
            ' SetItem Location here based on solution, project
            Dim toReturn As String

            toReturn = Project.ItemLocation & "\"
            toReturn &= mvarSolution.ItemName & "\"
            toReturn &= "Editors"
            Return toReturn
        End Get
        Set(ByVal Value As String)
            mvarItemLocation = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter loads lazily: only while the base value is empty does it read the QueryCommand
    ''' CDATA text, convert it with Xml2String and cache the result in the base property. The setter
    ''' always updates the in-memory command, but it writes the CDATA section and saves the file
    ''' only when the query has no parameters or the command equals DefaultMdxCommand. A
    ''' parameterised, non-default command therefore stays in memory only.
    ''' </summary>
    Public Overrides Property MdxCommand() As String
        Get
            If String.IsNullOrEmpty(MyBase.MdxCommand) Then
                Dim toReturn As String = ""


                toReturn = mvarItemMdxCommandCData.Value

                MyBase.MdxCommand = Xml2String(toReturn)
            End If
            Return MyBase.MdxCommand
        End Get
        Set(ByVal Value As String)
            MyBase.MdxCommand = Value

            ' MdxCommand here goes through the getter above. If the base value reads back empty,
            ' the stored CDATA text is reloaded before the comparison with DefaultMdxCommand.
            If Not HasParameters OrElse MdxCommand = DefaultMdxCommand Then
                ' Creates the CDATA child on the first write and appends it under the QueryCommand
                ' element, so that element reference must already be set, as it is after a valid
                ' load.
                If mvarItemMdxCommandCData Is Nothing Then
                    mvarItemMdxCommandCData = QueryDocument.CreateCDataSection("QueryCommand")
                    mvarItemMdxCommand.AppendChild(mvarItemMdxCommandCData)
                End If
                mvarItemMdxCommandCData.Value = MyBase.MdxCommand
                ' Saves to the computed ItemFile path rather than to mvarItemFile.
                QueryDocument.Save(ItemFile)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the cached cube when present. Otherwise it asks the client's ADOMD interop for the
    ''' cube named by the stored server, database and cube names, and caches the result. Without a
    ''' client, or when the fetch returns Nothing, the result is Nothing and the next read tries
    ''' again.
    ''' </summary>
    Public Overrides ReadOnly Property Cube() As Server.Cube
        Get
            ' Cleared on every read, including a cached hit, so after a hit it no longer holds the
            ' error from an earlier failed fetch.
            mvarLastErrorInfo = Nothing
            If mvarCube Is Nothing Then
                If (Me.Client IsNot Nothing) Then
                    canceldByUser = False
                    mvarCube = Me.Client.InteropAdomdServerClient().Cube(mvarServerName, mvarDatabaseName, mvarCubeName, mvarLastErrorInfo, True, Nothing)
                    canceldByUser = Me.Client.InteropAdomdServerClient.canceldByUser
                End If

                If mvarCube IsNot Nothing Then
                    Return mvarCube
                End If

            Else
                Return mvarCube
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads Cube first, so a missing cube, which may trigger a fetch, short-circuits to Nothing;
    ''' the scan below then uses the cached mvarCube. The first measure with MemberDefault set is
    ''' cached. If no measure has it, Nothing is returned and the scan repeats on every later read.
    ''' Example: measures A, B (default), C give B, and later reads return B without scanning.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultMeasure() As Server.Measure
        Get
            If Cube Is Nothing Then
                Return Nothing
            End If


            If mvarDefaultMeasure IsNot Nothing Then
                Return mvarDefaultMeasure
            Else
                If mvarCube.Measures Is Nothing Then
                    Return Nothing
                Else
                    If mvarCube.Measures.Count <= 0 Then
                        Return Nothing
                    Else
                        Dim toReturn As Server.Measure
                        ' Stops at the first flagged measure, so if several are flagged, the
                        ' earliest in the collection wins.
                        For Each toReturn In mvarCube.Measures
                            If toReturn.MemberDefault Then
                                Me.mvarDefaultMeasure = toReturn
                                Exit For
                            End If
                        Next
                        If Me.mvarDefaultMeasure IsNot Nothing Then
                            Return Me.mvarDefaultMeasure
                        Else
                            Return Nothing
                        End If
                    End If
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Before building text, it syncs SelectedLanguage with the SelectedLanguage property of the
    ''' open form named FormMain, read by reflection. When they differ, the shared localization
    ''' resources switch to the new culture. If that form is not open or has no such property, the
    ''' exception is swallowed and the current language stays. The text is built once and cached in
    ''' mvarLongTooltip; while that field is non-empty, later reads return it unchanged, timings
    ''' included.
    ''' </summary>
    Public Overrides ReadOnly Property LongTooltip() As String
        Get

            Try
                Dim frmMain As Form = Application.OpenForms("FormMain")
                Dim prop As System.Reflection.PropertyInfo = frmMain.GetType().GetProperty("SelectedLanguage")
                Dim myValue As Object = prop.GetValue(frmMain, Nothing)
                Dim mySelectedLanguage As LanguageEnum = CType(myValue, LanguageEnum)
                If mySelectedLanguage <> Me.SelectedLanguage Then
                    Me.SelectedLanguage = mySelectedLanguage
                    My.Resources.CubePlayerLocalization.Culture = Me.mvarCulture
                    Me.mvarShortTooltip = ""

                End If

            Catch ex As Exception

            End Try

            If Me.mvarLongTooltip = "" Then
                Dim array() As String = Me.ReturnCorrectedToolTipTExt
                ' Localized labels are used only when the padded label array has exactly nine
                ' entries, one per line below; otherwise fixed English labels are used. Each label
                ' from ReturnCorrectedToolTipTExt already has a common width, so every ': '
                ' separator starts at the same character position.
                If array.Length = 9 Then
                    Me.mvarLongTooltip = Me.mvarLongTooltip & array(0) & ": " & Me.ItemName & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & array(1) & ": " & Me.mvarServerName & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & array(2) & ": " & Me.mvarDatabaseName & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & array(3) & ": " & Me.mvarCubeName & vbNewLine
                    Me.mvarLongTooltip &= "--------------------------------------------" & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & array(4) & ": " & Me.mvarQueryParseTime.ToString & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & array(5) & ": " & Me.mvarQueryExecutionTime.ToString & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & array(6) & ": " & Me.mvarQueryPrepareGridTime.ToString & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & array(7) & ": " & Me.mvarQueryDisplayTime.ToString & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & array(8) & ": " & Me.mvarQueryPrepareDataTime.ToString
                Else
                    Me.mvarLongTooltip = Me.mvarLongTooltip & "Name       : " & Me.ItemName & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & "Server      : " & Me.mvarServerName & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & "Database : " & Me.mvarDatabaseName & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & "Cube        : " & Me.mvarCubeName & vbNewLine
                    Me.mvarLongTooltip &= "--------------------------------------------" & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & "Parse time : " & Me.mvarQueryParseTime.ToString & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & "Execution time : " & Me.mvarQueryExecutionTime.ToString & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & "Prepare time : " & Me.mvarQueryPrepareGridTime.ToString & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & "Display time : " & Me.mvarQueryDisplayTime.ToString & vbNewLine
                    Me.mvarLongTooltip = Me.mvarLongTooltip & "Prepare Data time : " & Me.mvarQueryPrepareDataTime.ToString
                End If

            End If
            Return Me.mvarLongTooltip
        End Get
    End Property

    ''' <summary>
    ''' Returns the nine localized tooltip labels, each right-padded with spaces to the length of
    ''' the longest label plus two. The labels are joined with a '||' marker and split back, so a
    ''' label that itself contains '||' changes the count, which the callers check against nine. An
    ''' exception before the split returns Nothing; one after it returns the array as far as it was
    ''' padded.
    ''' </summary>
    Private Function ReturnCorrectedToolTipTExt() As String()


        Dim toReturn As String() = Nothing
        Try

            ' The order here fixes the index each caller uses: name, server, database, cube, then
            ' the five timing labels.
            Dim arrString As String() = {My.Resources.CubePlayerLocalization.Z00001_NAME, "||", My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME, _
                                               "||", My.Resources.CubePlayerLocalization.Z00001_DATABASE_NAME, "||", My.Resources.CubePlayerLocalization.Z00001_CUBE_NAME, _
                                               "||", My.Resources.CubePlayerLocalization.Z00002_PARSE_TIME, "||", My.Resources.CubePlayerLocalization.Z00002_EXECUTION_TIME, _
                                               "||", My.Resources.CubePlayerLocalization.Z00002_PREPARE_TIME, "||", My.Resources.CubePlayerLocalization.Z00002_DISPLAY_TIME, _
                                               "||", My.Resources.CubePlayerLocalization.Z00002_PREPARE_TIME_DATA}


            Dim allText As String = String.Concat(arrString)
            Dim MyStr As String = ""
            toReturn = Split(allText, "||")
            ' Finds the longest label. Only strictly shorter strings are skipped, so a later label
            ' of equal length replaces an earlier one, which leaves the length used unchanged.
            For Each asd As String In toReturn
                If asd.Length < MyStr.Length Then
                Else
                    MyStr = asd
                End If
            Next
            Dim pos As Integer = 0
            Dim maxLen As String = ""
            Dim sep As String = "  "
            ' Pads each label with two spaces plus its shortfall from the longest label. Example:
            ' the longest label has 14 characters and 'Name' has 4, so pos is 10, sep becomes 12
            ' spaces, and the padded label has 16 characters, the same as the longest label with
            ' its two spaces.
            For i As Integer = 0 To toReturn.Length - 1
                pos = MyStr.Length - toReturn(i).Length
                sep = "  "
                For j As Integer = 0 To pos - 1
                    sep &= " "
                Next
                toReturn(i) &= sep
            Next


        Catch ex As Exception

        End Try
        Return toReturn

    End Function

    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.[Default]

    ''' <summary>
    ''' Assigning a new value rebuilds mvarCulture for that language; assigning the current value
    ''' does nothing. Only this object's culture field changes here; the tooltip getters are what
    ''' copy it to the shared resource class.
    ''' </summary>
    Public Property SelectedLanguage As LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get

        Set(value As LanguageEnum)
            If mvarSelectedLanguage <> value Then
                mvarSelectedLanguage = value
                ' Makes sure the culture is never left Nothing on the first change.
                ' CreateSpecificCulture with an empty name yields the invariant culture.
                If Me.mvarCulture Is Nothing Then
                    Me.mvarCulture = Globalization.CultureInfo.CurrentCulture
                    Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                End If
                ' Default maps to the invariant culture and each named language maps to one fixed
                ' region culture, for example German to de-DE. A language with no case here keeps
                ' the culture that was there before, which on the first change is the invariant
                ' one.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.[Default]
                        Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German
                        Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish
                        Me.mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select

            End If
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing until the first language change. The tooltip getters assign it to the resource
    ''' class's shared Culture, which affects every later lookup of those resources, not just this
    ''' object's.
    ''' </summary>
    Dim mvarCulture As Globalization.CultureInfo

    ''' <summary>
    ''' Uses the same language sync and layout as LongTooltip, but it refreshes the timings from
    ''' query history before the cache check, so the text can change between reads.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Try
                Dim frmMain As Form = Application.OpenForms("FormMain")
                Dim prop As System.Reflection.PropertyInfo = frmMain.GetType().GetProperty("SelectedLanguage")
                Dim myValue As Object = prop.GetValue(frmMain, Nothing)
                Dim mySelectedLanguage As LanguageEnum = CType(myValue, LanguageEnum)
                If mySelectedLanguage <> Me.SelectedLanguage Then
                    Me.SelectedLanguage = mySelectedLanguage
                    My.Resources.CubePlayerLocalization.Culture = Me.mvarCulture
                    Me.mvarShortTooltip = ""

                End If

            Catch ex As Exception

            End Try

            ' When more than one history entry exists, the timings of the last entry are copied
            ' and the cached text is cleared so that it is rebuilt below. Example: with three
            ' entries, index 2 is used; with zero or one entry, the stored timings and the cache
            ' stay as they are.
            If Not (Me.QueryHistories Is Nothing) Then
                If Me.QueryHistories.Count > 1 Then
                    Me.mvarQueryExecutionTime = Me.QueryHistories(Me.QueryHistories.Count - 1).QueryExecutionTime
                    Me.mvarQueryParseTime = Me.QueryHistories(Me.QueryHistories.Count - 1).QueryParseTime
                    Me.mvarQueryPrepareGridTime = Me.QueryHistories(Me.QueryHistories.Count - 1).QueryPrepareGridTime
                    Me.mvarQueryPrepareDataTime = Me.QueryHistories(Me.QueryHistories.Count - 1).QueryPrepareDataTime
                    Me.mvarShortTooltip = ""

                End If
            End If
            ' The display time is not refreshed from history above, so it keeps whatever value the
            ' field already holds.
            If Me.mvarShortTooltip = "" Then
                Dim array() As String = Me.ReturnCorrectedToolTipTExt()
                If array.Length = 9 Then
                    Me.mvarShortTooltip = Me.mvarShortTooltip & array(0) & ": " & Me.ItemName & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & array(1) & ": " & Me.mvarServerName & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & array(2) & ": " & Me.mvarDatabaseName & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & array(3) & ": " & Me.mvarCubeName & vbNewLine
                    Me.mvarShortTooltip &= "--------------------------------------------" & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & array(4) & ": " & Me.mvarQueryParseTime.ToString & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & array(5) & ": " & Me.mvarQueryExecutionTime.ToString & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & array(6) & ": " & Me.mvarQueryPrepareGridTime.ToString & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & array(7) & ": " & Me.mvarQueryDisplayTime.ToString & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & array(8) & ": " & Me.mvarQueryPrepareDataTime.ToString
                Else
                    Me.mvarShortTooltip = Me.mvarShortTooltip & "Name       : " & Me.ItemName & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & "Server      : " & Me.mvarServerName & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & "Database : " & Me.mvarDatabaseName & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & "Cube        : " & Me.mvarCubeName & vbNewLine
                    Me.mvarShortTooltip &= "--------------------------------------------" & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & "Parse time : " & Me.mvarQueryParseTime.ToString & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & "Execution time : " & Me.mvarQueryExecutionTime.ToString & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & "Prepare time : " & Me.mvarQueryPrepareGridTime.ToString & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & "Display time : " & Me.mvarQueryDisplayTime.ToString & vbNewLine
                    Me.mvarShortTooltip = Me.mvarShortTooltip & "Prepare Data time : " & Me.mvarQueryPrepareDataTime.ToString
                End If

            End If
            Return Me.mvarShortTooltip
        End Get
    End Property

    Public Property RunWithParameters() As Boolean
        Get
            Return mvarRunWithParameters
        End Get
        Set(ByVal Value As Boolean)
            mvarRunWithParameters = Value
        End Set
    End Property


    Public Property Include() As Boolean
        Get
            Return mvarInclude
        End Get
        Set(ByVal Value As Boolean)
            mvarInclude = Value
        End Set
    End Property

    ''' <summary>
    ''' A query can run only when the server, database and cube names are all set and not blank. For
    ''' example, a cube name of two spaces trims to length 0 and returns False. Neither the
    ''' connection nor the MDX is checked here.
    ''' </summary>
    Public Overrides ReadOnly Property IsExecutable() As Boolean
        Get
            If ServerName Is Nothing Then
                Return False
            End If
            If DatabaseName Is Nothing Then
                Return False
            End If
            If CubeName Is Nothing Then
                Return False
            End If

            If ServerName.Trim.Length <= 0 Then
                Return False
            End If
            If DatabaseName.Trim.Length <= 0 Then
                Return False
            End If
            If CubeName.Trim.Length <= 0 Then
                Return False
            End If

            Return True
        End Get
    End Property
    ''' <summary>
    ''' Parses the editor file at mvarItemFile and validates it step by step. Each structural
    ''' failure jumps to ExitEmpty, which leaves mvarIsValidDocument False and skips the base-class
    ''' initialisation. An exception anywhere is caught, also marks the document invalid, but then
    ''' still runs MyBase.InitialiseDocument. Only a complete pass reads the configuration, saves
    ''' the document to the computed ItemFile path and sets the valid flag.
    ''' </summary>
    Protected Overrides Sub InitialiseDocument()
        ' Outside a stable build, this shows a warning and runs the base Init, then continues with
        ' the parsing below, so in that mode both paths run.
        If Not GarroTix.Common.Version.VersionSwitch.IsStableVersion Then
            System.Windows.Forms.MessageBox.Show("Old init function called in unstable mode in QueryEditor", "GarroTix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MyBase.Init()
        End If
        Try
            mvarIsValidDocument = False
            Dim ex As ErrorInfo.VirtualErrorInfoBase = Nothing
            Dim MyXml As String = ReadFile(mvarItemFile, ex)
            ' An empty result is treated as unreadable whatever its cause; the error detail in ex
            ' is not examined.
            If MyXml = "" Then
                ' For that exact literal path, the error message is skipped, but the document is
                ' still left invalid. Every other empty read reports ErrorReadingFile for the file
                ' first.
                If mvarItemFile = "|||||€€€€€|||||€€€€€|||||?????" Then
                    GoTo ExitEmpty
                End If
                Msg(Me, Nothing, MsgType.ErrorReadingFile, mvarItemFile)
                GoTo ExitEmpty
            End If

            ' A new document replaces the previous one. LoadXml throws on malformed XML, and the
            ' Catch below turns that into an invalid document.
            mvarQueryDocument = New Core.CubePlayerXmlDocument
            mvarQueryDocument.LoadXml(MyXml)

            ' Takes the first QueryEditor element anywhere in the document. Further ones are
            ' ignored, and if there is none the document stays invalid.
            Dim MyElements As XmlNodeList = mvarQueryDocument.GetElementsByTagName("QueryEditor")

            '3
            If MyElements.Count <= 0 Then
                GoTo ExitEmpty
            End If

            Dim MyQueryEditor As XmlNode = MyElements.Item(0)

            'provera da li smo dobro na glasali tag
            '4
            If MyQueryEditor.Name <> "QueryEditor" Then
                GoTo ExitEmpty
            End If

            'Check so se nema dupli atributi na nodeto

            '5
            If MyQueryEditor.Attributes.Count < 1 Then
                GoTo ExitEmpty
            End If

            '6
            If Not MyQueryEditor.Attributes(0).Name.Equals("name") Then
                ' The item name must be the first attribute, not merely present. For example,
                ' <QueryEditor description='x' name='Q1'> fails here even though it carries a
                ' name.
                GoTo ExitEmpty
            End If

            mvarItemName = MyQueryEditor.Attributes("name").Value

            ' The location is rebuilt from the project and the solution rather than taken from the
            ' file, matching the ItemLocation getter.
            mvarItemLocation = Project.ItemLocation & "\"
            mvarItemLocation &= mvarSolution.ItemName & "\"
            mvarItemLocation &= "Editors"
            '8
            If mvarItemName.Trim.Equals("") Then
                GoTo ExitEmpty
            End If
            '9
            If mvarItemLocation.Trim.Equals("") Then
                GoTo ExitEmpty
            End If
            'Opis 
            '--------
            If MyQueryEditor.Attributes.Count <= 1 Then
            Else
                ' A description is read only when it is the second attribute. In any other
                ' position it is ignored, and mvarItemDescription keeps its previous value.
                If MyQueryEditor.Attributes(1).Name = "description" Then
                    mvarItemDescription = MyQueryEditor.Attributes("description").Value
                End If

            End If


            ' From here on, mvarItemRoot is the node that Paste, GetOuterXML, GetInnerXML and the
            ' creating setters read and append to.
            mvarItemRoot = MyQueryEditor

            '10 <QueryEditor name></QueryEditor>
            If mvarItemRoot.ChildNodes.Count <= 0 Then
                GoTo ExitEmpty
            End If
            ' Because the loop variable is typed XmlElement, every child must be an element: a
            ' comment or text node fails the cast, and the Catch marks the document invalid. Names
            ' not listed below are skipped, and when a name repeats, the last element wins.
            Dim el As XmlElement
            'Za svaki child element server, database, cube
            For Each el In mvarItemRoot.ChildNodes
                Select Case el.Name
                    Case "PanelDirection"
                        mvarItemPanelDirection = CType(el, XmlElement)
                    Case "PanelLag"
                        mvarItemPanelLag = CType(el, XmlElement)

                    ' Server, Database and Cube require their first attribute to be 'name' with a
                    ' non-blank value; any failure aborts loading. The element itself is kept so
                    ' that ChangeConnection can later rewrite that attribute in place.
                    Case "Server"
                        '11
                        If el.Attributes.Count <= 0 Then
                            GoTo ExitEmpty
                        End If
                        '12
                        If Not el.Attributes(0).Name.Equals("name") Then
                            GoTo ExitEmpty
                        End If
                        mvarServerName = el.Attributes("name").Value

                        '13
                        If mvarServerName.Trim.Length <= 0 Then
                            GoTo ExitEmpty
                        End If
                        mvarItemServer = CType(el, XmlElement)
                        '14
                    Case "datasourceinfo"
                        '11
                        If el.Attributes.Count <= 0 Then
                            GoTo ExitEmpty
                        End If
                        '12
                        If Not el.Attributes(0).Name.Equals("name") Then
                            GoTo ExitEmpty
                        End If
                        mvarDataSourceInfo = el.Attributes("name").Value

                        ' Unlike the server, database and cube names, a blank data-source value is
                        ' accepted and stored as an empty string.
                        If String.IsNullOrEmpty(mvarDataSourceInfo) Then
                            mvarDataSourceInfo = ""
                        End If


                        mvarItemDataSourceInfo = CType(el, XmlElement)
                    Case "Database"

                        '15
                        If el.Attributes.Count <= 0 Then
                            GoTo ExitEmpty
                        End If
                        '16
                        If Not el.Attributes(0).Name.Equals("name") Then
                            GoTo ExitEmpty
                        End If
                        mvarDatabaseName = el.Attributes("name").Value
                        '18
                        If mvarDatabaseName.Trim.Length <= 0 Then
                            GoTo ExitEmpty
                        End If
                        mvarItemDatabase = CType(el, XmlElement)
                    Case "Cube"
                        '15
                        If el.Attributes.Count <= 0 Then
                            GoTo ExitEmpty
                        End If
                        '16
                        If Not el.Attributes(0).Name.Equals("name") Then
                            GoTo ExitEmpty
                        End If
                        mvarCubeName = el.Attributes("name").Value
                        '18
                        If mvarCubeName.Trim.Length <= 0 Then
                            GoTo ExitEmpty
                        End If
                        mvarItemCube = CType(el, XmlElement)

                    ' QueryCommand must have at least one child, and its first child is cast to a
                    ' CDATA section. Plain text in that position throws, and the Catch makes the
                    ' document invalid. The MdxCommand property reads and writes this CDATA node.
                    Case "QueryCommand"
                        mvarItemMdxCommand = el
                        If mvarItemMdxCommand.ChildNodes Is Nothing Then
                            GoTo ExitEmpty
                        End If
                        If mvarItemMdxCommand.ChildNodes.Count <= 0 Then
                            GoTo ExitEmpty
                        End If
                        mvarItemMdxCommandCData = CType(mvarItemMdxCommand.ChildNodes(0), XmlCDataSection)
                    Case "QueryInternalQueries"
                        mvarItemQueryInternalQueries = el
                    Case "QueryParameters"
                        mvarItemQueryParameters = el
                    Case "QueryLayouts"
                        mvarItemQueryLayouts = el
                    Case "QueryProperties"
                        mvarItemQueryProperties = el
                    Case "NonEmptyCrossjoin"
                        mvarItemNonEmptyCrossJoin = el
                    Case "DiscardEmptyRows"
                        mvarItemDiscardEmptyRows = el
                    Case "DiscardEmptyColumns"
                        mvarItemDiscardEmptyColumns = el
                    Case "AllowOnlyDistinctMembers"
                        mvarItemAllowOnlyDistinctMembers = el
                    Case "MeasureInColumn"
                        mvarItemMeasureInColumn = el
                    Case "AutoExecution"
                        mvarItemAutoExecution = el
                    Case "Show2DGraph"
                        mvarItemShow2DGraph = el
                    Case "ShowCurrentmemberGraph"
                        mvarItemShowCurrentmemberGraph = el
                    Case "TableDisplayMode"
                        mvarItemTableDisplayMode = el
                    Case "TableResultsDisplay"
                        mvarItemTableResultsDisplay = el
                    Case "TableRowHeaderStyle"
                        mvarItemQueryTableRowHeaderStyle = el
                    Case "TableColumnHeaderStyle"
                        mvarItemQueryTableColumnHeaderStyle = el
                    Case "TableExtraRowHeaderStyle"
                        mvarItemQueryTableExtraRowHeaderStyle = el
                    Case "TableExtraColumnHeaderStyle"
                        mvarItemQueryTableExtraColumnHeaderStyle = el
                    Case "DataStyle"
                        mvarItemQueryTableDataStyle = el
                    Case "EmptyArea"
                        mvarItemQueryTableEmptyAreaStyle = el
                    Case "QuerySumsRightStyle"
                        mvarItemQuerySumsRightStyle = el
                    Case "QuerySumsBottomStyle"
                        mvarItemQuerySumsBottomStyle = el
                    Case "QuerySumsRightBottomStyle"
                        mvarItemQuerySumsRightBottomStyle = el
                    Case "QueryPercentInSetRightStyle"
                        mvarItemQueryPercentInSetRightStyle = el
                    Case "QueryPercentInSetBottomStyle"
                        mvarItemQueryPercentInSetBottomStyle = el
                    Case "QueryPercentInSetRightBottomStyle"
                        mvarItemQueryPercentInSetRightBottomStyle = el
                    Case "QueryPercentInSeriesRightStyle"
                        mvarItemQueryPercentInSeriesRightStyle = el
                    Case "QueryPercentInSeriesBottomStyle"
                        mvarItemQueryPercentInSeriesBottomStyle = el
                    Case "QueryPercentInSeriesRightBottomStyle"
                        mvarItemQueryPercentInSeriesRightBottomStyle = el
                    Case "QueryMaxStyle"
                        mvarItemQueryMaxStyle = el
                    Case "QueryMinStyle"
                        mvarItemQueryMinStyle = el
                    Case "QueryAverageRightStyle"
                        mvarItemQueryAverageRightStyle = el
                    Case "QueryAverageBottomStyle"
                        mvarItemQueryAverageBottomStyle = el
                    Case "QueryAverageRightBottomStyle"
                        mvarItemQueryAverageRightBottomStyle = el
                    Case "QueryRankRightStyle"
                        mvarItemQueryRankRightStyle = el
                    Case "QueryRankBottomStyle"
                        mvarItemQueryRankBottomStyle = el
                    Case "QueryRankRightBottomStyle"
                        mvarItemQueryRankRightBottomStyle = el
                    Case "QueryDifferenceRightStyle"
                        mvarItemQueryDifferenceRightStyle = el
                    Case "QueryDifferenceBottomStyle"
                        mvarItemQueryDifferenceBottomStyle = el
                    Case "QueryDifferenceRightBottomStyle"
                        mvarItemQueryDifferenceRightBottomStyle = el
                    Case "QuerySubtotalStyle"
                        mvarItemQuerySubtotalStyle = el
                    Case "TableRowHeaderLength"
                        mvarItemQueryTableRowHeaderLength = el
                    Case "TableColumnHeaderLength"
                        mvarItemQueryTableColumnHeaderLength = el
                    Case "TableStyleType"
                        mvarItemQueryStyleType_Table = el
                    Case "GraphStyleType"
                        mvarItemQueryStyleType_Graph = el
                    Case "GraphType"
                        mvarItemGraphType = el
                    Case "GraphShowLegend"
                        mvarShowLegend = el
                    Case "GraphShowLabels"
                        mvarShowLabels = el
                    Case "GraphShowLabelsX"
                        mvarShowLabelsX = el
                    Case "GraphShowLabelsY"
                        mvarShowLabelsY = el
                    Case "GraphShowInverted"
                        mvarShowInverted = el
                    Case "GraphShowOutline"
                        mvarShowOutline = el
                    Case "GraphShowStacked"
                        mvarShowStacked = el
                    Case "GraphDrawGradient"
                        mvarDrawGradient = el
                    Case "GraphDrawHatched"
                        mvarDrawHatched = el

                    Case "GraphGridLinesAxisX"
                        mvarGridLinesAxisX = el
                    Case "GraphGridLinesAxisY"
                        mvarGridLinesAxisY = el
                    Case "GraphAxisXReversed"
                        mvarAxisXReversed = el
                    Case "GraphAxisXVisible"
                        mvarAxisXVisible = el
                    Case "GraphAxisYReversed"
                        mvarAxisYReversed = el
                    Case "GraphAxisYVisible"
                        mvarAxisYVisible = el
                    Case "GraphShow3D"
                        mvarShow3D = el
                    Case "GraphShow3DDepth"
                        mvarShow3DDepth = el
                    Case "GraphShow3DElevation"
                        mvarShow3DElevation = el
                    Case "GraphShow3DRotation"
                        mvarShow3DRotation = el
                    Case "GraphShow3DShading"
                        mvarShow3DShading = el
                    Case "GraphClusterOverlap"
                        mvarClusterOverlap = el
                    Case "GraphClusterWidth"
                        mvarClusterWidth = el
                    Case "GraphOffset"
                        mvarOffset = el
                    Case "GraphLastMeasure"
                        mvarLastMeasure = el
                    Case "GraphSchemaName"
                        mvarSchemaName = el
                    ' This element name comes from the CPGraph2DSetting type name, so renaming
                    ' that class changes which element is recognised in saved files.
                    Case GetType(CPGraph2DSetting).Name
                        mvarItemCPGraph2DSetting = el
                    Case "QueryExceptionsStyles"
                        mvarItemQueryExceptionsStyle = el
                    Case "Comments"
                        mvarItemComments = el
                    Case "QueryMeasuresStyles"
                        mvarItemQueryMeasuresStyle = el
                    Case "QueryMembersStyles"
                        mvarItemQueryMembersStyle = el
                    Case "AllMembers"
                        mvarItemAllMembers = el
                    Case "ShortNames"
                        mvarItemShortNames = el
                    Case "MeasurePosition"
                        mvarItemMeasurePosition = el
                    Case "AkBool"
                        mvarItemAkBool = el
                    Case "AkString"
                        mvarItemAkString = el
                    Case "TableOperationsListPacked"
                        mvarTableOperationsListPacked = el
                    Case "TableOperationsBaseMDX"
                        mvarTableOperationsBaseMDX = el
                    Case "DoWeHaveSum"
                        mvarDoWeHaveSum = el
                    Case "DoWeHaveAverage"
                        mvarDoWeHaveAverage = el
                    Case "IsPivotTable"
                        mvarIsPivotTable = el
                    Case "IsMixedTable"
                        mvarIsMixedTable = el
                    Case "CellProperties"
                        mvarItemUseCellProperties = el

                    Case "CELL_BACK_COLOR"
                        mvarCELL_BACK_COLOR = el

                    Case "CELL_EVALUATION_LIST"
                        mvarCELL_CELL_EVALUATION_LIST = el

                    Case "CELL_ORDINAL"
                        mvarCELL_CELL_ORDINAL = el

                    Case "CELL_FONT_FLAG"
                        mvarCELL_FONT_FLAG = el

                    Case "CELL_FONT_SIZE"
                        mvarCELL_FONT_SIZE = el

                    Case "CELL_FORE_COLOR"
                        mvarCELL_FORE_COLOR = el

                    Case "CELL_FORMAT_STRING"
                        mvarCELL_FORMAT_STRING = el

                    Case "CELL_FORMATTED_VALUE"
                        mvarCELL_FORMATTED_VALUE = el

                    Case "CELL_NON_EMPTY_BEHAVIOR"
                        mvarCELL_NON_EMPTY_BEHAVIOR = el

                    Case "CELL_SOLVE_ORDER"
                        mvarCELL_SOLVE_ORDER = el

                    Case "CELL_VALUE"
                        mvarCELL_VALUE = el
                    Case "MGDefault"
                        mvarItemIsMGDefault = el

                End Select


            Next
            '20
            If mvarItemServer Is Nothing Then
                ' After the loop, Server, Database, Cube, QueryCommand with its CDATA,
                ' QueryInternalQueries, QueryParameters and QueryLayouts are mandatory. Every
                ' other element may be absent, which leaves its field Nothing, so the property
                ' getters have to handle that case.
                GoTo ExitEmpty
            End If
            '21
            If mvarItemDatabase Is Nothing Then
                GoTo ExitEmpty
            End If
            '22
            If mvarItemCube Is Nothing Then
                GoTo ExitEmpty
            End If
            '25
            If mvarItemMdxCommand Is Nothing Then
                GoTo ExitEmpty
            End If
            '27
            If mvarItemMdxCommandCData Is Nothing Then
                GoTo ExitEmpty
            End If
            '28
            If mvarItemQueryInternalQueries Is Nothing Then
                GoTo ExitEmpty
            End If
            '29
            If mvarItemQueryParameters Is Nothing Then
                GoTo ExitEmpty
            End If

            '30
            If mvarItemQueryLayouts Is Nothing Then
                GoTo ExitEmpty
            End If


            ' ReadQueryConfiguration runs only on a structurally complete document. The Save that
            ' follows writes to the computed ItemFile path, which need not equal the mvarItemFile
            ' path the document was read from.
            ReadQueryConfiguration()
            Me.QueryDocument.Save(ItemFile)

            mvarIsValidDocument = True
        Catch ex As Exception
            mvarIsValidDocument = False
        End Try

        ' Reached after success or after a caught exception, but never through a GoTo ExitEmpty.
        MyBase.InitialiseDocument()

ExitEmpty:

    End Sub

    ''' <summary>
    ''' The getter returns the first attribute's value only when that attribute is named 'value' and
    ''' is not blank; a whitespace-only value comes back as an empty string. The setter creates the
    ''' AkString element under the root on first use, updates ItemAkString and saves at once to
    ''' mvarItemFile. Every assignment, including those made by Paste, therefore writes the file.
    ''' </summary>
    Public Property AkString() As String
        Get
            ' SetItem Information Value here ...
            If mvarItemAkString Is Nothing Then
                Return ""
            End If
            If mvarItemAkString.Attributes.Count <= 0 Then
                Return ""
            End If
            If mvarItemAkString.Attributes(0).Name <> "value" Then
                Return ""
            End If
            If mvarItemAkString.Attributes(0).Value Is Nothing Then
                Return ""
            End If
            If mvarItemAkString.Attributes(0).Value.Trim = "" Then
                Return ""
            End If
            Return mvarItemAkString.Attributes(0).Value
        End Get
        Set(ByVal Value As String)
            ' Set the value to the attribute
            If mvarItemAkString Is Nothing Then
                mvarItemAkString = QueryDocument.CreateElement("AkString")
                Me.mvarItemRoot.AppendChild(mvarItemAkString)
            End If
            ' On a newly created element, this makes 'value' the first attribute, which the
            ' getter's index-0 check relies on.
            mvarItemAkString.SetAttribute("value", Value)
            ItemAkString = Value
            ' This needs to persist ... so we save it!
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Read rules are the same as AkString. The setter writes into the existing element and does
    ''' not create one, so it relies on the file having held a TableOperationsListPacked element.
    ''' Each assignment saves to mvarItemFile.
    ''' </summary>
    Public Property TableOperationsListPacked() As String
        Get
            ' SetItem Information Value here ...
            If mvarTableOperationsListPacked Is Nothing Then
                Return ""
            End If
            If mvarTableOperationsListPacked.Attributes.Count <= 0 Then
                Return ""
            End If
            If mvarTableOperationsListPacked.Attributes(0).Name <> "value" Then
                Return ""
            End If
            If mvarTableOperationsListPacked.Attributes(0).Value Is Nothing Then
                Return ""
            End If
            If mvarTableOperationsListPacked.Attributes(0).Value.Trim = "" Then
                Return ""
            End If
            Return mvarTableOperationsListPacked.Attributes(0).Value
        End Get
        Set(ByVal Value As String)
            ' Set the value to the attribute
            mvarTableOperationsListPacked.SetAttribute("value", Value)
            itemTableOperationsListPacked = Value
            ' This needs to persist ... so we save it!
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Read rules are the same as AkString. The setter, like TableOperationsListPacked, only
    ''' updates an element loaded from the file and saves to mvarItemFile on each assignment.
    ''' </summary>
    Public Property TableOperationsBaseMDX() As String
        Get
            ' SetItem Information Value here ...
            If mvarTableOperationsBaseMDX Is Nothing Then
                Return ""
            End If
            If mvarTableOperationsBaseMDX.Attributes.Count <= 0 Then
                Return ""
            End If
            If mvarTableOperationsBaseMDX.Attributes(0).Name <> "value" Then
                Return ""
            End If
            If mvarTableOperationsBaseMDX.Attributes(0).Value Is Nothing Then
                Return ""
            End If
            If mvarTableOperationsBaseMDX.Attributes(0).Value.Trim = "" Then
                Return ""
            End If
            Return mvarTableOperationsBaseMDX.Attributes(0).Value
        End Get
        Set(ByVal Value As String)
            ' Set the value to the attribute
            mvarTableOperationsBaseMDX.SetAttribute("value", Value)
            itemTableOperationsBaseMDX = Value
            ' This needs to persist ... so we save it!
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Chooses the typed overload by the exact runtime type of MySource, so a subclass of a listed
    ''' type matches no case and nothing is pasted; QueryStaticReportPanel has its own overload but
    ''' no case here. A QueryDesigner or QueryDashBoardPanel source always includes its exceptions.
    ''' A QueryEditor source passes its parsed exception list unless inner XML is supplied.
    ''' </summary>
    Public Sub Paste(ByRef MySource As Object, Optional ByVal IncludeParameters As Boolean = False, Optional ByVal qexInnerXML As String = Nothing)
        Select Case MySource.GetType
            Case GetType(QueryDesigner)
                Paste(CType(MySource, QueryDesigner), True)
            Case GetType(QueryEditor)
                If qexInnerXML Is Nothing Then
                    Paste(CType(MySource, QueryEditor), IncludeParameters, CType(MySource, QueryEditor).QueryExceptions, Nothing)
                Else
                    Paste(CType(MySource, QueryEditor), IncludeParameters, Nothing, qexInnerXML)
                End If
            Case GetType(QueryParameter)
                ' A parameter pastes the query that owns it, back through this dispatcher with
                ' parameters and inner XML off, so the owner's runtime type picks the overload.
                Paste(CType(MySource, QueryParameter).Parent, IncludeParameters:=False, qexInnerXML:=Nothing)
            Case GetType(QueryHistory)
                Paste(CType(MySource, QueryHistory))
            Case GetType(QueryDashBoardPanel)
                Paste(CType(MySource, QueryDashBoardPanel), True)


        End Select
    End Sub

    ''' <summary>
    ''' Copies the designer's extended configuration and table styles, then, in guarded blocks,
    ''' graph settings, parameter MDX, exceptions, comments, style XML and panel layout. The
    ''' table-style assignments are not guarded, so an exception there stops the paste with the
    ''' later settings uncopied. Each later Try block instead swallows its own failure and moves on.
    ''' </summary>
    Public Sub Paste(ByRef MySource As QueryDesigner, Optional ByVal MyIncludeExceptions As Boolean = True)
        SetExtendedConfigurationForPaste(MySource)

        DataSourceInfo = MySource.DataSourceInfo
        QueryDisplayMode = MySource.QueryDisplayMode
        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle()
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QuerySubtotalStyle = MySource.QuerySubtotalStyle
        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
        QueryStyleType_Table = MySource.QueryStyleType_Table

        ' Each of these three setters saves the document file on its own, so this step alone
        ' writes the file three times.
        AkString = MySource.AkString
        TableOperationsListPacked = MySource.TableOperationsListPacked
        TableOperationsBaseMDX = MySource.TableOperationsBaseMDX

        Try

            QueryStyleType_Graph = MySource.QueryStyleType_Graph
            QueryGraph2DType = MySource.QueryGraph2DType
            ShowLegend = MySource.ShowLegend
            ShowLabels = MySource.ShowLabels
            ShowInverted = MySource.ShowInverted
            ShowOutline = MySource.ShowOutline
            ShowStacked = MySource.ShowStacked
            DrawGradient = MySource.DrawGradient
            DrawHatched = MySource.DrawHatched
            GridLinesAxisX = MySource.GridLinesAxisX
            GridLinesAxisY = MySource.GridLinesAxisY
            AxisXReversed = MySource.AxisXReversed
            AxisXVisible = MySource.AxisXVisible
            AxisYReversed = MySource.AxisYReversed
            AxisYVisible = MySource.AxisYVisible
            Show3D = MySource.Show3D
            Show3DDepth = MySource.Show3DDepth
            Show3DElevation = MySource.Show3DElevation
            Show3DRotation = MySource.Show3DRotation
            Show3DShading = MySource.Show3DShading
            ClusterOverlap = MySource.ClusterOverlap
            ClusterWidth = MySource.ClusterWidth
            Offset = MySource.Offset
            LastMeasure = MySource.LastMeasure
            SchemaName = MySource.SchemaName
            ShowLabelsX = MySource.ShowLabelsX
            ShowLabelsY = MySource.ShowLabelsY
            ' Parameter MDX is copied whenever the designer has parameters. It sits inside the
            ' graph Try, so a failing graph assignment above also skips it.
            Try
                If Not (MySource.QueryParameters Is Nothing) Then
                    If MySource.QueryParameters.Count > 0 Then
                        SetParametersMdx(MySource.GetParameterMdx)
                    End If
                End If

            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try

        ' Exceptions are copied as raw inner XML, not rebuilt member by member as the QueryEditor
        ' overload does.
        If MyIncludeExceptions Then
            SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)
        End If

        Try

            ItemComments = MySource.ItemComments

            SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)

            SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)

        Catch ex As Exception

        End Try
        Try
            PanelDirection = MySource.PanelDirection
            PanelLag = MySource.PanelLag
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' sets Extended configuration from
    ''' </summary>
    ''' <param name="MySource"></param>
    ''' <remarks></remarks>
    Public Sub SetExtendedConfigurationForPaste(MySource As QueryBase)
        ' Copies the text of the source's ExtendedConfiguration element into this item's element,
        ' wrapped in a CDATA section. The destination element is created if missing even when the
        ' source has none, and it is then left empty. Example: source text <a x='1'/> becomes
        ' destination inner XML <![CDATA[<a x='1'/>]]>, so the markup is stored as text and not
        ' parsed as child nodes.
        Dim srcInnerXml As String = Nothing
        Dim srcEc As XmlNode = MySource.ItemRoot.SelectSingleNode("ExtendedConfiguration")
        If srcEc IsNot Nothing Then
            ' InnerText gives the text with any CDATA wrapper removed, so the value is wrapped
            ' once below and not twice.
            srcInnerXml = srcEc.InnerText
        End If
        Dim dstEc As XmlNode = Me.mvarItemRoot.SelectSingleNode("ExtendedConfiguration")
        If dstEc Is Nothing Then
            dstEc = mvarQueryDocument.CreateElement("ExtendedConfiguration")
            Me.mvarItemRoot.AppendChild(dstEc)
        End If
        ' Without a source element, the destination keeps whatever content it already had.
        If srcInnerXml IsNot Nothing Then
            dstEc.InnerXml = String.Format("<![CDATA[{0}]]>", srcInnerXml)
        End If
    End Sub

    ''' <summary>
    ''' Works like the designer overload, but also copies Show2DGraph and the original file,
    ''' location and name, and it copies parameter MDX only when IncludeParameters is set.
    ''' Exceptions are rebuilt member by member from the source's list. Inner XML in qexInnerXML is
    ''' applied afterwards, and only when the source's IsExceptionDefined flag is off.
    ''' </summary>
    Public Sub Paste(ByRef MySource As QueryEditor, Optional ByVal IncludeParameters As Boolean = False,
                     Optional ByVal qex As QueryExceptions = Nothing, Optional ByVal qexInnerXML As String = Nothing)
        SetExtendedConfigurationForPaste(MySource)


        DataSourceInfo = MySource.DataSourceInfo
        QueryDisplayMode = MySource.QueryDisplayMode
        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle()
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QuerySubtotalStyle = MySource.QuerySubtotalStyle
        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength

        QueryStyleType_Table = MySource.QueryStyleType_Table

        AkString = MySource.AkString
        TableOperationsListPacked = MySource.TableOperationsListPacked
        TableOperationsBaseMDX = MySource.TableOperationsBaseMDX

        ' ItemComments is inside the graph Try here, so a failure in QueryStyleType_Graph also
        ' skips the comments.
        Try
            QueryStyleType_Graph = MySource.QueryStyleType_Graph
            ItemComments = MySource.ItemComments

            QueryGraph2DType = MySource.QueryGraph2DType
            ShowLegend = MySource.ShowLegend
            ShowLabels = MySource.ShowLabels
            ShowInverted = MySource.ShowInverted
            ShowOutline = MySource.ShowOutline
            ShowStacked = MySource.ShowStacked
            DrawGradient = MySource.DrawGradient
            DrawHatched = MySource.DrawHatched

            GridLinesAxisX = MySource.GridLinesAxisX
            GridLinesAxisY = MySource.GridLinesAxisY
            AxisXReversed = MySource.AxisXReversed
            AxisXVisible = MySource.AxisXVisible
            AxisYReversed = MySource.AxisYReversed
            AxisYVisible = MySource.AxisYVisible
            Show3D = MySource.Show3D
            Show3DDepth = MySource.Show3DDepth
            Show3DElevation = MySource.Show3DElevation
            Show3DRotation = MySource.Show3DRotation
            Show3DShading = MySource.Show3DShading
            ClusterOverlap = MySource.ClusterOverlap
            ClusterWidth = MySource.ClusterWidth
            Offset = MySource.Offset
            LastMeasure = MySource.LastMeasure
            SchemaName = MySource.SchemaName
            Show2DGraph = MySource.Show2DGraph

            ShowLabelsX = MySource.ShowLabelsX
            ShowLabelsY = MySource.ShowLabelsY


        Catch ex As Exception

        End Try

        If IncludeParameters Then
            Try
                If Not (MySource.QueryParameters Is Nothing) Then
                    If MySource.QueryParameters.Count > 0 Then
                        SetParametersMdx(MySource.GetParameterMdx)
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

        ' Existing exceptions are cleared only if this editor has them defined. The source's
        ' entries are then appended, so the result follows the source's list rather than merging
        ' with this editor's list.
        If IsExceptionDefined Then
            QueryExceptions.Clear()
        End If
        ' Each source exception becomes a QueryMeasure carrying its bounds and its empty-cell
        ' rule. A clone goes into QueryExceptions, and AddExceptionMember registers the measure
        ' with the same max and min styles. A source list that is defined but empty adds nothing.
        If MySource.IsExceptionDefined Then
            If MySource.QueryExceptions.Count > 0 Then
                Dim qmn As QueryException
                Dim qm As QueryMeasure
                For Each qmn In MySource.QueryExceptions
                    qm = New QueryMeasure
                    qm.MeasureName = qmn.ItemUniqueName
                    qm.MeasureCaption = qmn.ItemName
                    qm.MaximumValue = qmn.MaxValue
                    qm.MinimumValue = qmn.MinValue
                    qm.ExcludeEmptyCells = qmn.ExcludeEmptyCells
                    qm.IsExceptionDefined = True
                    QueryExceptions.Add(GarroTix.Utility.Poly.Clone(qmn))
                    Me.AddExceptionMember(qm, qmn.MaxStyle, qmn.MinStyle, False, True, "")
                Next
            End If
        Else
            ' When the source's flag is off but a list exists, the same rebuild runs from that
            ' list.
            If MySource.QueryExceptions IsNot Nothing Then
                Dim qmn As QueryException
                Dim qm As QueryMeasure
                For Each qmn In MySource.QueryExceptions
                    qm = New QueryMeasure
                    qm.MeasureName = qmn.ItemUniqueName
                    qm.MeasureCaption = qmn.ItemName
                    qm.MaximumValue = qmn.MaxValue
                    qm.MinimumValue = qmn.MinValue
                    qm.ExcludeEmptyCells = qmn.ExcludeEmptyCells
                    qm.IsExceptionDefined = True
                    QueryExceptions.Add(GarroTix.Utility.Poly.Clone(qmn))
                    Me.AddExceptionMember(qm, qmn.MaxStyle, qmn.MinStyle, False, True, "")
                Next
            Else
                If MySource.IsExceptionDefined Then
                    SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)
                End If
            End If
            ' Supplied inner XML is applied after any rebuilt entries, and only on this path.
            If qexInnerXML IsNot Nothing Then
                SetQueryExceptionsInnerXML(qexInnerXML)
            End If
        End If


        ' Failures while copying the original file, location and name are ignored, and the
        ' remaining steps still run.
        Try
            Me.ItemOriginalFile = MySource.ItemOriginalFile
            Me.ItemOriginalLocation = MySource.ItemOriginalLocation
            Me.ItemOriginalName = MySource.ItemOriginalName
        Catch ex As Exception

        End Try
        Try

            Me.SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)
            Me.SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)
        Catch ex As Exception

        End Try
        Try
            Me.PanelDirection = MySource.PanelDirection
            Me.PanelLag = MySource.PanelLag
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Table styles, exceptions, the AkString and table-operation values, and comments come from
    ''' the history entry itself. The data source, graph settings, measure and 2D graph style XML,
    ''' and the panel layout come from the entry's Parent. Guarded blocks make a missing parent skip
    ''' those parts.
    ''' </summary>
    Public Sub Paste(ByRef MySource As QueryHistory)
        Try
            If MySource.Parent IsNot Nothing Then
                DataSourceInfo = MySource.Parent.DataSourceInfo
            End If
        Catch

        End Try
        QueryDisplayMode = MySource.QueryDisplayMode
        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle()
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
        QueryStyleType_Table = MySource.QueryStyleType_Table
        AkString = MySource.AkString
        TableOperationsListPacked = MySource.TableOperationsListPacked
        TableOperationsBaseMDX = MySource.TableOperationsBaseMDX
        ' If Parent is Nothing, the first access throws and all graph settings are skipped
        ' together.
        Try

            QueryStyleType_Graph = MySource.Parent.QueryStyleType_Graph
            QueryGraph2DType = MySource.Parent.QueryGraph2DType
            ShowLegend = MySource.Parent.ShowLegend
            ShowLabels = MySource.Parent.ShowLabels
            ShowInverted = MySource.Parent.ShowInverted
            ShowOutline = MySource.Parent.ShowOutline
            ShowStacked = MySource.Parent.ShowStacked
            DrawGradient = MySource.Parent.DrawGradient
            DrawHatched = MySource.Parent.DrawHatched
            GridLinesAxisX = MySource.Parent.GridLinesAxisX
            GridLinesAxisY = MySource.Parent.GridLinesAxisY
            AxisXReversed = MySource.Parent.AxisXReversed
            AxisXVisible = MySource.Parent.AxisXVisible
            AxisYReversed = MySource.Parent.AxisYReversed
            AxisYVisible = MySource.Parent.AxisYVisible
            Show3D = MySource.Parent.Show3D
            Show3DDepth = MySource.Parent.Show3DDepth
            Show3DElevation = MySource.Parent.Show3DElevation
            Show3DRotation = MySource.Parent.Show3DRotation
            Show3DShading = MySource.Parent.Show3DShading
            ClusterOverlap = MySource.Parent.ClusterOverlap
            ClusterWidth = MySource.Parent.ClusterWidth
            Offset = MySource.Parent.Offset
            LastMeasure = MySource.Parent.LastMeasure
            SchemaName = MySource.Parent.SchemaName

            ShowLabelsX = MySource.Parent.ShowLabelsX
            ShowLabelsY = MySource.Parent.ShowLabelsY
        Catch ex As Exception

        End Try

        ' Cleared unconditionally, so a history entry with no exception list leaves this editor
        ' with no exceptions.
        QueryExceptions.Clear()
        If MySource.QueryExceptions IsNot Nothing Then
            Dim qmn As QueryException
            Dim qm As QueryMeasure
            For Each qmn In MySource.QueryExceptions
                qm = New QueryMeasure
                qm.MeasureName = qmn.ItemUniqueName
                qm.MeasureCaption = qmn.ItemName
                qm.MaximumValue = qmn.MaxValue
                qm.MinimumValue = qmn.MinValue
                qm.ExcludeEmptyCells = qmn.ExcludeEmptyCells
                qm.IsExceptionDefined = True
                QueryExceptions.Add(GarroTix.Utility.Poly.Clone(qmn))
                Me.AddExceptionMember(qm, qmn.MaxStyle, qmn.MinStyle, False, True, "")
            Next
        Else
        End If

        ' A missing Parent throws after ItemComments is already copied, so the comments survive
        ' while both style XML copies are skipped.
        Try
            ItemComments = MySource.ItemComments
            SetMeasuresStyleInnerXML(MySource.Parent.GetMeasuresStyleInnerXML)

            SetGraph2DStyleInnerXML(MySource.Parent.GetGraph2DStyleInnerXML)
        Catch ex As Exception

        End Try
        Try
            PanelDirection = MySource.Parent.PanelDirection
            PanelLag = MySource.Parent.PanelLag
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies extended configuration and table and graph settings from the panel, and exceptions
    ''' only when MyIncludeExceptions is set. The exception step removes this editor's exceptions,
    ''' applies the panel's exception XML and registers each panel exception as a measure. That
    ''' whole step shares one Try, so a failure there leaves the exceptions partly copied.
    ''' </summary>
    Public Sub Paste(ByRef MySource As QueryDashBoardPanel, Optional ByVal MyIncludeExceptions As Boolean = True)
        SetExtendedConfigurationForPaste(MySource)
        DataSourceInfo = MySource.DataSourceInfo
        QueryDisplayMode = MySource.QueryDisplayMode
        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle()
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QuerySubtotalStyle = MySource.QuerySubtotalStyle
        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
        QueryStyleType_Table = MySource.QueryStyleType_Table
        AkString = MySource.AkString
        TableOperationsListPacked = MySource.TableOperationsListPacked
        TableOperationsBaseMDX = MySource.TableOperationsBaseMDX


        Try

            QueryStyleType_Graph = MySource.QueryStyleType_Graph
            QueryGraph2DType = MySource.QueryGraph2DType
            ShowLegend = MySource.ShowLegend
            ShowLabels = MySource.ShowLabels
            ShowInverted = MySource.ShowInverted
            ShowOutline = MySource.ShowOutline
            ShowStacked = MySource.ShowStacked
            DrawGradient = MySource.DrawGradient
            DrawHatched = MySource.DrawHatched

            GridLinesAxisX = MySource.GridLinesAxisX
            GridLinesAxisY = MySource.GridLinesAxisY
            AxisXReversed = MySource.AxisXReversed
            AxisXVisible = MySource.AxisXVisible
            AxisYReversed = MySource.AxisYReversed
            AxisYVisible = MySource.AxisYVisible
            Show3D = MySource.Show3D
            Show3DDepth = MySource.Show3DDepth
            Show3DElevation = MySource.Show3DElevation
            Show3DRotation = MySource.Show3DRotation
            Show3DShading = MySource.Show3DShading
            ClusterOverlap = MySource.ClusterOverlap
            ClusterWidth = MySource.ClusterWidth
            Offset = MySource.Offset
            LastMeasure = MySource.LastMeasure
            SchemaName = MySource.SchemaName

            ShowLabelsX = MySource.ShowLabelsX
            ShowLabelsY = MySource.ShowLabelsY
        Catch ex As Exception

        End Try

        If MyIncludeExceptions Then
            Try
                If IsExceptionDefined Then
                    Me.RemoveExceptions(True)
                End If

                ' When the panel has no exception XML but defines exceptions, members are added
                ' from its list here, before the XML is set below and the same list is walked
                ' again.
                If String.IsNullOrEmpty(MySource.GetQueryExceptionsInnerXML()) Then
                    Dim s As String = ""
                    If MySource.IsExceptionDefined Then
                        Dim qmn As QueryException
                        Dim qm As QueryMeasure = Nothing
                        For Each qmn In MySource.QueryExceptions

                            qm = Nothing

                            qm = New QueryMeasure
                            qm.MeasureName = qmn.ItemUniqueName
                            qm.MeasureCaption = qmn.ItemName
                            qm.IsExceptionDefined = True
                            qm.ResetExceptionsMeasure(qmn.MaxValue, qmn.MinValue, True, True, "", "")
                            qm.ExcludeEmptyCells = qmn.ExcludeEmptyCells
                            Me.AddExceptionMember(qm, qmn.MaxStyle, qmn.MinStyle, False, True, "")

                        Next
                    End If
                Else

                End If

                ' The panel's exception XML is applied whatever its content. Each defined
                ' exception is then registered as a measure with its max and min styles.
                Me.SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)
                If MySource.IsExceptionDefined Then
                    Dim qmn As QueryException
                    Dim qm As QueryMeasure = Nothing
                    For Each qmn In MySource.QueryExceptions

                        qm = Nothing

                        qm = New QueryMeasure
                        qm.MeasureName = qmn.ItemUniqueName
                        qm.MeasureCaption = qmn.ItemName
                        qm.IsExceptionDefined = True
                        qm.ResetExceptionsMeasure(qmn.MaxValue, qmn.MinValue, True, True, "", "")
                        qm.ExcludeEmptyCells = qmn.ExcludeEmptyCells
                        Me.AddExceptionMember(qm, qmn.MaxStyle, qmn.MinStyle, False, True, "")

                    Next
                End If


            Catch ex As Exception

            End Try
        End If

        If IsExceptionDefined Then
        End If

        ' Comments and style XML come last; this overload does not copy panel direction or lag.
        Try
            ItemComments = MySource.ItemComments
            SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)
            SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This is the only overload that copies the MDX command. It goes through the MdxCommand
    ''' setter, which saves the file when the query has no parameters or the command equals the
    ''' default. The extended-configuration copy is written inline and guarded here. AkString and
    ''' the table-operation values are not copied, and exceptions come from the panel's inner XML
    ''' unconditionally.
    ''' </summary>
    Public Sub Paste(ByRef MySource As QueryStaticReportPanel)
        Try

            Dim srcInnerXml As String = Nothing
            Dim srcEc As XmlNode = MySource.ItemRoot.SelectSingleNode("ExtendedConfiguration")
            If srcEc IsNot Nothing Then
                srcInnerXml = srcEc.InnerText
            End If
            Dim dstEc As XmlNode = Me.mvarItemRoot.SelectSingleNode("ExtendedConfiguration")
            If dstEc Is Nothing Then
                dstEc = mvarQueryDocument.CreateElement("ExtendedConfiguration")
                Me.mvarItemRoot.AppendChild(dstEc)
            End If
            If srcInnerXml IsNot Nothing Then
                dstEc.InnerXml = String.Format("<![CDATA[{0}]]>", srcInnerXml)
            End If
        Catch ex As Exception

        End Try
        DataSourceInfo = MySource.DataSourceInfo
        ' The assignment happens before the styles are copied, so a save triggered by the setter
        ' writes the document without the styles set below.
        MdxCommand = MySource.MdxCommand
        QueryDisplayMode = MySource.QueryDisplayMode
        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle()
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle

        QuerySubtotalStyle = MySource.QuerySubtotalStyle
        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength

        QueryStyleType_Table = MySource.QueryStyleType_Table

        Try
            QueryStyleType_Graph = MySource.QueryStyleType_Graph

            QueryGraph2DType = MySource.QueryGraph2DType
            ShowLegend = MySource.ShowLegend
            ShowLabels = MySource.ShowLabels
            ShowInverted = MySource.ShowInverted
            ShowOutline = MySource.ShowOutline
            ShowStacked = MySource.ShowStacked
            DrawGradient = MySource.DrawGradient
            DrawHatched = MySource.DrawHatched
            GridLinesAxisX = MySource.GridLinesAxisX
            GridLinesAxisY = MySource.GridLinesAxisY
            AxisXReversed = MySource.AxisXReversed
            AxisXVisible = MySource.AxisXVisible
            AxisYReversed = MySource.AxisYReversed
            AxisYVisible = MySource.AxisYVisible
            Show3D = MySource.Show3D
            Show3DDepth = MySource.Show3DDepth
            Show3DElevation = MySource.Show3DElevation
            Show3DRotation = MySource.Show3DRotation
            Show3DShading = MySource.Show3DShading
            ClusterOverlap = MySource.ClusterOverlap
            ClusterWidth = MySource.ClusterWidth
            Offset = MySource.Offset
            LastMeasure = MySource.LastMeasure
            SchemaName = MySource.SchemaName
            Show2DGraph = MySource.Show2DGraph

            ShowLabelsX = MySource.ShowLabelsX
            ShowLabelsY = MySource.ShowLabelsY
        Catch ex As Exception

        End Try

        ' This call is not inside a Try, so a failure here ends the paste before comments, style
        ' XML and panel layout are copied.
        SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML())

        Try

            ItemComments = MySource.ItemComments
            SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)

            SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)
        Catch ex As Exception

        End Try
        Try
            PanelDirection = MySource.PanelDirection
            PanelLag = MySource.PanelLag
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the root QueryEditor element with its own tag and attributes. When
    ''' InitialiseDocument stopped before setting the root, it returns an empty string.
    ''' </summary>
    Public Function GetOuterXML() As String
        Dim toReturn As String = ""
        If mvarItemRoot Is Nothing Then
            Return toReturn
        Else
            Return mvarItemRoot.OuterXml()
        End If
    End Function

    ''' <summary>
    ''' Returns only the child markup, without the QueryEditor tag and its attributes. It is empty
    ''' when no root exists.
    ''' </summary>
    Public Function GetInnerXML() As String
        Dim toReturn As String = ""
        If mvarItemRoot Is Nothing Then
            Return toReturn
        Else
            Return mvarItemRoot.InnerXml()
        End If
    End Function

    ''' <summary>
    ''' Renames server, database and cube, first inside each query parameter's substitution command
    ''' and then on the editor itself, and saves once if anything changed. Find names are compared
    ''' ignoring case, and '*' as a find name matches any value. '*' as a new name leaves that part
    ''' unchanged, while an empty new name is ignored only for the editor's own names. All
    ''' exceptions are swallowed.
    ''' </summary>
    Public Overrides Sub ChangeConnection(Optional ByRef MyServerName As String = "", Optional ByRef MyDatabaseName As String = "",
                                 Optional ByRef MyCubeName As String = "", Optional ByRef FindServerName As String = "",
                                 Optional ByRef FindDatabaseName As String = "", Optional ByRef FindCubeName As String = "")
        ' Nothing is changed unless the editor has loaded its Server, Database and Cube elements,
        ' which every valid document has.
        If mvarItemServer Is Nothing Then
            Exit Sub
        End If
        If mvarItemDatabase Is Nothing Then
            Exit Sub
        End If
        If mvarItemCube Is Nothing Then
            Exit Sub
        End If

        Dim IsChanged As Boolean = False

        Try
            Dim FindServer As String = FindServerName
            Dim FindDatabase As String = FindDatabaseName
            Dim FindCube As String = FindCubeName

            ' Parameters are handled in one Try around the whole loop. An exception in one
            ' parameter, such as a Property element with no value attribute, ends the loop for the
            ' remaining parameters, while the editor's own names below are still updated.
            Dim ParamsNode As System.Xml.XmlNode = ItemRoot.SelectSingleNode("QueryParameters")
            If ParamsNode IsNot Nothing Then
                Try
                    Dim parNodes As XmlNodeList = ParamsNode.SelectNodes("QueryParameter")
                    For Each parNode As XmlNode In parNodes
                        Dim ParamChanged As Boolean = False
                        ' Each parameter keeps its own connection as Property elements named
                        ' Server, Database and Cube under its substitution command. A missing node
                        ' counts as not found unless the find name is '*'.
                        Dim srvNode As XmlNode = parNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Server']")
                        Dim dbNode As XmlNode = parNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Database']")
                        Dim cubeNode As XmlNode = parNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Cube']")
                        If (srvNode IsNot Nothing) AndAlso (srvNode.Attributes IsNot Nothing) AndAlso (srvNode.Attributes.Count > 0) Then
                        End If
                        If (dbNode IsNot Nothing) AndAlso (dbNode.Attributes IsNot Nothing) AndAlso (dbNode.Attributes.Count > 0) Then
                        End If
                        If (cubeNode IsNot Nothing) AndAlso (cubeNode.Attributes IsNot Nothing) AndAlso (cubeNode.Attributes.Count > 0) Then
                        End If
                        Dim changeCount As Integer = 0

                        'find new names
                        Dim toServer As String = MyServerName
                        Dim toDatabase As String = MyDatabaseName
                        Dim toCube As String = MyCubeName


                        Dim foundServer As Boolean = False
                        Dim foundDatabase As Boolean = False
                        Dim foundCube As Boolean = False

                        ' A parameter qualifies only when all three find names match. A part found
                        ' through '*' is not rewritten, because the rewrite below still compares
                        ' the stored value with the find name. Example: find ('SRV1', '*', '*')
                        ' with new names ('Srv2', '*', '*') rewrites only the server of parameters
                        ' whose server is srv1 in any case.
                        If FindServer = "*" Then
                            toServer = "*"
                            foundServer = True
                        Else
                            If (srvNode IsNot Nothing) AndAlso FindServer.ToUpper.Equals(srvNode.Attributes("value").Value.ToUpper) Then
                                foundServer = True
                            End If
                        End If

                        If FindDatabase = "*" Then
                            toDatabase = "*"
                            foundDatabase = True
                        Else
                            If (dbNode IsNot Nothing) AndAlso FindDatabase.ToUpper.Equals(dbNode.Attributes("value").Value.ToUpper) Then
                                foundDatabase = True
                            End If
                        End If

                        If FindCube = "*" Then
                            toCube = "*"
                            foundCube = True
                        Else
                            If (cubeNode IsNot Nothing) AndAlso FindCube.ToUpper.Equals(cubeNode.Attributes("value").Value.ToUpper) Then
                                foundCube = True
                            End If
                        End If
                        If foundServer AndAlso foundDatabase AndAlso foundCube Then
                            If MyServerName <> "*" Then
                                If FindServer <> "" Then
                                    If (srvNode IsNot Nothing) AndAlso FindServer.ToUpper.Equals(srvNode.Attributes("value").Value.ToUpper) Then
                                        srvNode.Attributes("value").Value = MyServerName
                                        ParamChanged = True
                                    End If

                                End If
                            End If
                            If MyDatabaseName <> "*" Then
                                If FindDatabase <> "" Then
                                    If (dbNode IsNot Nothing) AndAlso FindDatabase.ToUpper.Equals(dbNode.Attributes("value").Value.ToUpper) Then
                                        dbNode.Attributes("value").Value = MyDatabaseName
                                        ParamChanged = True
                                    End If

                                End If
                            End If
                            If MyCubeName <> "*" Then
                                If FindCube <> "" Then
                                    ' The cube is rewritten only when the find and new names
                                    ' differ in an exact, case-sensitive comparison, so 'sales' to
                                    ' 'Sales' still rewrites. The parameter's MDX in its CDATA is
                                    ' then rewritten with the new cube name, and an empty parser
                                    ' result keeps the old MDX.
                                    If (cubeNode IsNot Nothing) AndAlso FindCube.ToUpper.Equals(cubeNode.Attributes("value").Value.ToUpper) AndAlso (FindCube <> MyCubeName) Then
                                        cubeNode.Attributes("value").Value = MyCubeName
                                        ParamChanged = True
                                        Dim mdxNode As XmlNode = parNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/MDXCommand")
                                        If (mdxNode IsNot Nothing) AndAlso (mdxNode.ChildNodes IsNot Nothing) AndAlso (mdxNode.ChildNodes.Count > 0) AndAlso (mdxNode.ChildNodes(0).GetType Is GetType(XmlCDataSection)) Then
                                            Dim cDataNode As XmlCDataSection = CType(mdxNode.ChildNodes(0), XmlCDataSection)
                                            Dim MdxStr As String = cDataNode.Value
                                            If MdxStr <> "" Then
                                                MdxStr = GetChangeCubeName(MdxStr, MyCubeName)
                                                If MdxStr <> "" Then
                                                    cDataNode.Value = MdxStr
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            Continue For
                        End If

                        ' Runs for every qualifying parameter, including one whose Property values
                        ' were left unchanged.
                        Dim ConnStrNode As XmlNode = parNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/ConnectionString")
                        If (ConnStrNode IsNot Nothing) AndAlso (ConnStrNode.ChildNodes IsNot Nothing) AndAlso (ConnStrNode.ChildNodes.Count > 0) AndAlso (ConnStrNode.ChildNodes(0).GetType Is GetType(XmlCDataSection)) Then
                            Dim cDataNode As XmlCDataSection = CType(ConnStrNode.ChildNodes(0), XmlCDataSection)
                            Dim connString As String = cDataNode.Value
                            If connString <> "" Then
                                If FindServer <> "*" Then
                                    ' The replace ignores case and leaves the rest of the
                                    ' connection string as it was. Example: "Provider=MSOLAP;Data
                                    ' Source=Srv1" with find name "srv1" and new name "Srv2"
                                    ' becomes "Provider=MSOLAP;DATA SOURCE=Srv2". The match is on
                                    ' the exact text "DATA SOURCE=" directly followed by the name,
                                    ' so spaces around the equals sign stop it from matching.
                                    connString = Replace(connString, "DATA SOURCE=" & FindServer, "DATA SOURCE=" & MyServerName, 1, -1, CompareMethod.Text)
                                End If


                                If connString <> "" Then
                                    cDataNode.Value = connString
                                End If
                            End If
                        End If
                        ' Only changes to the Server, Database or Cube properties set
                        ' ParamChanged; a connection-string edit on its own does not.
                        If ParamChanged Then
                            IsChanged = True
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
            ' The editor's own names change only when the new name is neither '*' nor empty,
            ' differs from the current name ignoring case, and the element's first attribute is
            ' 'name'. Renaming 'sales' to 'SALES' is therefore skipped.
            If MyServerName <> "*" Then
                If MyServerName <> "" Then
                    If Not MyServerName.ToUpper.Equals(mvarServerName.ToUpper) Then
                        If mvarItemServer IsNot Nothing Then
                            If mvarItemServer.Attributes.Count > 0 Then
                                If mvarItemServer.Attributes(0).Name = "name" Then
                                    mvarItemServer.Attributes(0).Value = MyServerName
                                    mvarServerName = MyServerName
                                    IsChanged = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            If MyDatabaseName <> "*" Then
                If MyDatabaseName <> "" Then
                    If Not MyDatabaseName.ToUpper.Equals(mvarDatabaseName.ToUpper) Then
                        If mvarItemDatabase IsNot Nothing Then
                            If mvarItemDatabase.Attributes.Count > 0 Then
                                If mvarItemDatabase.Attributes(0).Name = "name" Then
                                    mvarItemDatabase.Attributes(0).Value = MyDatabaseName
                                    mvarDatabaseName = MyDatabaseName
                                    IsChanged = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' A cube change also rewrites the editor's own MDX command through the parser.
            If MyCubeName <> "*" Then
                If MyCubeName <> "" Then
                    If Not MyCubeName.ToUpper.Equals(mvarCubeName.ToUpper) Then
                        If mvarItemCube IsNot Nothing Then
                            If mvarItemCube.Attributes.Count > 0 Then
                                If mvarItemCube.Attributes(0).Name = "name" Then

                                    mvarItemCube.Attributes(0).Value = MyCubeName
                                    mvarCubeName = MyCubeName

                                    'dodati promjenu query-ija bez parametara.
                                    Dim MyMdx As String = Me.MdxCommand

                                    ' The MDX is read through the MdxCommand getter, so it may
                                    ' first be loaded from the CDATA section. Assigning the result
                                    ' through the setter updates the in-memory command and may
                                    ' save on its own. The direct CDATA write after it changes the
                                    ' stored text even when the setter skips it because the query
                                    ' has parameters.
                                    If MyMdx <> "" AndAlso (mvarItemMdxCommandCData IsNot Nothing) Then
                                        Dim mdxParser As QueryContext.QueryMDXParser
                                        mdxParser = New QueryContext.QueryMDXParser(MyMdx)
                                        MyMdx = mdxParser.ChangeCubeName(MyCubeName)
                                        If MyMdx <> "" Then
                                            Me.MdxCommand = MyMdx
                                            mvarItemMdxCommandCData.Value = MyMdx
                                        End If
                                    End If


                                    IsChanged = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' IsChanged is set by the editor's own server, database and cube updates above and by
            ' any parameter edited in the loop.
            If IsChanged Then
                ' Saves to mvarItemFile, the path the document was read from, not to the computed
                ' ItemFile path.
                Me.QueryDocument.Save(mvarItemFile)

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Wraps QueryMDXParser.ChangeCubeName. An empty or Nothing input returns an empty string
    ''' without parsing, and the callers treat an empty result as a signal to leave the MDX
    ''' unchanged.
    ''' </summary>
    Private Function GetChangeCubeName(MyMdx As String, MyCubeName As String) As String
        Dim toReturn As String = ""
        If MyMdx IsNot Nothing AndAlso MyMdx <> "" Then
            Dim MyMdxQueryParser As New QueryContext.QueryMDXParser(MyMdx)
            toReturn = MyMdxQueryParser.ChangeCubeName(MyCubeName)
        End If

        Return toReturn

    End Function

End Class
