' Manages a static report container. The container is a configuration file named after the report,
' with the extension .sreport-cfg, inside a location folder. Its XML holds a QueryStaticReports
' element that lists registered query reports, and each of those reports is also stored as its own
' .staticReport-cfg file in a subfolder named after the container. The constructors fill in the
' name, location and file, either from a client XML element or from a file path, and then load the
' configuration into QueryDocument. The QueryStaticReports property builds the in-memory
' collection lazily from that element, writing any missing report files from the element's XML.
' Register, unregister and rename keep the files on disk, the child elements and the collection in
' step, then write the configuration back through SaveDocument.
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.IO

Imports GarroTix.Utility
Imports GarroTix.Utility.Ostalo
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames

Public Class StaticReport
    Inherits BaseObject

#Region "Variables"
    Private mvarClient As Client
    ''' <summary>
    ''' Client XML element this container was built from; it is set only when that element passes
    ''' ValidateStaticReportElement.
    ''' </summary>
    Private mvarClientElement As System.Xml.XmlElement
    ''' <summary>
    ''' The QueryStaticReports node inside mvarQueryDocument. Registered reports are read from it,
    ''' appended to it and removed from it, and saving QueryDocument persists those changes.
    ''' </summary>
    Private mvarQueryStaticReportsElement As Xml.XmlElement
    Private mvarQueryStaticReports As QueryStaticReports
    Private mvarQueryDocument As Garrotix.Orion.Core.CubePlayerXmlDocument
    ''' <summary>
    ''' The first StaticReport element found in the loaded configuration; its first child must be
    ''' QueryStaticReports for the document to count as valid.
    ''' </summary>
    Private mvarItemRoot As System.Xml.XmlElement
    Private mvarIsTempStaticReport As Boolean
    Private mvarType As StaticReportType
    ''' <summary>
    ''' Set by the client-element constructor; when True, the configuration file is not read during
    ''' construction.
    ''' </summary>
    Private IsStartUp As Boolean = False
    ''' <summary>
    ''' Set by the file-path constructor; when True, it selects the same no-read initialisation as
    ''' the start-up path.
    ''' </summary>
    Private IsFromSave As Boolean = False
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Base constructor that every other constructor chains to. It sets an empty report collection,
    ''' marks the report as not temporary, and gives it the Registered type before any file work
    ''' happens.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client)
        mvarObjectType = ObjectTypeEnum.StaticReport
        mvarClient = MyClient
        mvarQueryStaticReports = New QueryStaticReports(Me)
        mvarIsTempStaticReport = False
        mvarType = StaticReportType.Registered
    End Sub

    ''' <summary>
    ''' Validation fills in the name, description, location and file as a side effect. The
    ''' configuration is loaded only when the expected file exists on disk.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client, ByVal MyClientElement As System.Xml.XmlElement)
        Me.New(MyClient)
        If ValidateStaticReportElement(MyClientElement) = True Then
            mvarClientElement = MyClientElement
            InitialiseDocument()
        End If
    End Sub

    ''' <summary>
    ''' Same as the element constructor, except that a start-up call only marks the document valid
    ''' and leaves QueryDocument and the QueryStaticReports element unset.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client, ByVal MyClientElement As System.Xml.XmlElement, ByVal IsItStartUp As Boolean)
        Me.New(MyClient)
        If ValidateStaticReportElement(MyClientElement) = True Then
            mvarClientElement = MyClientElement
            IsStartUp = IsItStartUp
            If IsStartUp Then
                InitialiseDocument_StartUp()
            Else
                InitialiseDocument()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Derives the item name from the file name. For example, C:\R\Sales.sreport-cfg gives Name
    ''' Sales.sreport-cfg; the directory text and slashes are not present, and removing the
    ''' extension leaves Sales. Replace removes every occurrence of the extension text, not only the
    ''' trailing one.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client, ByVal MyItemFile As String)
        Me.New(MyClient)
        Dim MyFI As FileInfo
        MyFI = New FileInfo(MyItemFile)
        If MyFI.Exists Then
            mvarItemFile = MyItemFile
            mvarItemLocation = MyFI.DirectoryName
            mvarItemName = Replace(MyFI.Name, MyFI.DirectoryName, "")
            mvarItemName = Replace(mvarItemName, "\", "")
            mvarItemName = Replace(mvarItemName, "/", "")
            mvarItemName = Replace(mvarItemName, MyFI.Extension, "")
        End If
        ' When the file was missing, the fields above were not assigned here. Visual Basic treats
        ' Nothing as equal to an empty string in this comparison, so construction stops without
        ' loading.
        If mvarItemFile = "" Then Exit Sub
        If mvarItemLocation = "" Then Exit Sub
        InitialiseDocument()
    End Sub


    ''' <summary>
    ''' File-path constructor that can skip reading the file. When IsitFromSave is True, the
    ''' document is only marked valid, as in the start-up path.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client, ByVal MyItemFile As String, ByVal IsitFromSave As Boolean)
        Me.New(MyClient)
        Dim MyFI As FileInfo
        MyFI = New FileInfo(MyItemFile)
        If MyFI.Exists Then
            mvarItemFile = MyItemFile
            mvarItemLocation = MyFI.DirectoryName
            mvarItemName = Replace(MyFI.Name, MyFI.DirectoryName, "")
            mvarItemName = Replace(mvarItemName, "\", "")
            mvarItemName = Replace(mvarItemName, "/", "")
            mvarItemName = Replace(mvarItemName, MyFI.Extension, "")
        End If
        If mvarItemFile = "" Then Exit Sub
        If mvarItemLocation = "" Then Exit Sub
        IsFromSave = IsitFromSave
        If IsFromSave = True Then
            InitialiseDocument_StartUp()
        Else
            InitialiseDocument()
        End If
    End Sub

#End Region

#Region "Routines"

    ''' <summary>
    ''' Copies the name, description and location attributes into the item fields, then requires a
    ''' non-blank name and location. It builds the expected path as location\name.sreport-cfg, so
    ''' name Sales and location C:\R give C:\R\Sales.sreport-cfg. The result is True only if that
    ''' file exists.
    ''' </summary>
    Private Function ValidateStaticReportElement(ByVal MyNode As Xml.XmlElement) As Boolean
        If MyNode.Name <> "StaticReport" Then Return False
        If MyNode.Attributes.Count <= 0 Then Return False
        Dim MyAttr As Xml.XmlAttribute
        Dim MyAttrName As String
        For Each MyAttr In MyNode.Attributes
            MyAttrName = MyAttr.Name
            Select Case MyAttrName
                Case "name"
                    mvarItemName = MyAttr.Value
                Case "description"
                    mvarItemDescription = MyAttr.Value
                Case "location"
                    mvarItemLocation = MyAttr.Value
            End Select
        Next
        If mvarItemName.Trim.Equals("") Then Return False
        If mvarItemLocation.Trim.Equals("") Then Return False
        mvarItemFile = mvarItemLocation & "\" _
             & mvarItemName & ".sreport-cfg"
        Dim MyFI As FileInfo
        MyFI = New FileInfo(mvarItemFile)
        If MyFI.Exists Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Reads the container file and parses it. The document is marked valid only after the
    ''' StaticReport root and its QueryStaticReports first child have both been found. Any exception
    ''' is passed to Ostalo.E and leaves the document invalid.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            mvarIsValidDocument = False
            Dim MyErrorInfo As ErrorInfo.VirtualErrorInfoBase = Nothing
            Dim MyRez As String = XMLHelper.ReadFile(mvarItemFile, MyErrorInfo)
            If MyRez = "" Then
                Msg(Me, Nothing, MsgType.ErrorReadingFile, mvarItemFile)
                Exit Sub
            End If
            ' Removes one fixed run of sixteen spaces before each tag. Indentation of any other
            ' width is left as it is.
            MyRez = MyRez.Replace("                <", "<")
            mvarQueryDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument()
            mvarQueryDocument.LoadXml(MyRez)
            ' Searches the whole document by tag name and uses the first match, so a StaticReport
            ' element nested deeper still counts.
            Dim CubeNodes As System.Xml.XmlNodeList = mvarQueryDocument.GetElementsByTagName("StaticReport")
            If CubeNodes.Count <= 0 Then Exit Sub
            Dim CubeNode As System.Xml.XmlNode = CubeNodes.Item(0)
            If CubeNode.Name <> "StaticReport" Then Exit Sub
            mvarItemRoot = CubeNode
            If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub
            ' Only the first child is checked. If QueryStaticReports appears in any other
            ' position, the element stays Nothing and the document stays invalid.
            If mvarItemRoot.ChildNodes(0).Name = "QueryStaticReports" Then
                mvarQueryStaticReportsElement = mvarItemRoot.ChildNodes(0)
            End If
            If mvarQueryStaticReportsElement Is Nothing Then Exit Sub
            mvarIsValidDocument = True
            MyRez = ""
        Catch ex As Exception
            Ostalo.E(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Marks the document valid without reading any file. Callers on this path get no QueryDocument
    ''' and no QueryStaticReports element from construction.
    ''' </summary>
    Private Sub InitialiseDocument_StartUp()
        Try
            mvarIsValidDocument = False
            Dim MyErrorInfo As ErrorInfo.VirtualErrorInfoBase = Nothing
            mvarIsValidDocument = True
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Parses the given XML text and writes it to myFileName. A parse failure or a write failure
    ''' both return False instead of throwing.
    ''' </summary>
    Private Function CreateQueryStaticReport(ByVal myFileName As String, ByVal MyInnerXML As String) As Boolean
        Try
            Dim CubeDoc As New Garrotix.Orion.Core.CubePlayerXmlDocument()
            CubeDoc.loadXml(MyInnerXML)
            CubeDoc.save(myFileName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes a file list named CubePlayer.FileList.spm-cfg into the location\name subfolder, with
    ''' one StaticReport element carrying a name attribute for each report in the collection. It
    ''' does nothing if the subfolder is missing, and any exception is swallowed.
    ''' </summary>
    Private Sub PrepareQueryStaticReportsFile(Optional ByVal MyRecreate As Boolean = False)
        Try
            Dim MyDI As New DirectoryInfo(mvarItemLocation & "\" _
                         & mvarItemName)
            If Not MyDI.Exists Then Exit Sub
            Dim MyFilefile As String = MyDI.FullName & "\CubePlayer.FileList.spm-cfg"
            ' With MyRecreate set, any existing list is deleted first; the writer below overwrites
            ' the file in any case.
            If MyRecreate = True Then
                If System.IO.File.Exists(MyFilefile) Then System.IO.File.Delete(MyFilefile)
            End If
            Dim MyUserQsrDocument As Garrotix.Orion.Core.CubePlayerXmlDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument()

            Dim MyDeclaration As Xml.XmlDeclaration = MyUserQsrDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim MyRootNode As Xml.XmlElement = MyUserQsrDocument.CreateElement("Root")
            MyUserQsrDocument.AppendChild(MyRootNode)
            ' The declaration has to sit ahead of the root, so it is inserted before the root
            ' after the root has been appended.
            MyUserQsrDocument.InsertBefore(MyDeclaration, MyRootNode)
            Dim MyRegisterReportSetElement As Xml.XmlElement = MyUserQsrDocument.CreateElement("QueryStaticReports")
            MyRootNode.AppendChild(MyRegisterReportSetElement)
            If mvarQueryStaticReports.Count > 0 Then
                Dim MyReport As QueryStaticReport
                Dim MyReportXMLElement As Xml.XmlElement
                For Each MyReport In mvarQueryStaticReports
                    MyReportXMLElement = MyUserQsrDocument.CreateElement("StaticReport")
                    MyReportXMLElement.SetAttribute("name", MyReport.ItemName)
                    MyRegisterReportSetElement.AppendChild(MyReportXMLElement)
                Next
            End If
            Dim htmlwriter As System.IO.StreamWriter
            ' The writer uses the player's default encoding, while the declaration names UTF-16,
            ' so the bytes follow the writer's encoding.
            htmlwriter = New System.IO.StreamWriter(MyFilefile, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
            MyUserQsrDocument.Save(htmlwriter)
            If Not htmlwriter Is Nothing Then htmlwriter.Close()
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Loads reports lazily, and only while the collection is empty, so later calls return the
    ''' cached collection. For each QueryStaticReport child whose first attribute is name, it reads
    ''' location\name\&lt;report&gt;.staticReport-cfg. Location C:\R, container Sales and report Q1
    ''' give C:\R\Sales\Q1.staticReport-cfg.
    ''' </summary>
    Public ReadOnly Property QueryStaticReports() As QueryStaticReports
        Get
            If mvarQueryStaticReports Is Nothing Then mvarQueryStaticReports = New QueryStaticReports(Me)
            If mvarQueryStaticReports.Count = 0 Then
                If mvarQueryStaticReportsElement Is Nothing Then Return mvarQueryStaticReports
                If mvarQueryStaticReportsElement.ChildNodes Is Nothing Then Return mvarQueryStaticReports
                If mvarQueryStaticReportsElement.ChildNodes.Count <= 0 Then Return mvarQueryStaticReports
                Dim MyFolder As String
                Dim MyDI As DirectoryInfo
                Try
                    MyFolder = mvarItemLocation & "\" _
                             & mvarItemName
                    MyDI = New DirectoryInfo(MyFolder)
                    ' The report subfolder is created on first access. If the folder cannot be
                    ' created, the empty collection is returned.
                    If Not MyDI.Exists Then
                        MyDI = New DirectoryInfo(MyFolder)
                        MyDI.Create()
                    End If
                Catch ex As Exception
                    Return mvarQueryStaticReports
                End Try
                Dim MyRegisterStaticReportCurrentNode As Xml.XmlNode
                For Each MyRegisterStaticReportCurrentNode In mvarQueryStaticReportsElement
                    If Not MyRegisterStaticReportCurrentNode.Name.Equals("QueryStaticReport") _
                     OrElse MyRegisterStaticReportCurrentNode.Attributes.Count <= 0 Then Continue For
                    ' A name attribute in any other position than first causes the node to be
                    ' skipped.
                    If MyRegisterStaticReportCurrentNode.Attributes(0).Name = "name" Then
                        Try
                            MyFolder = MyDI.FullName & "\"
                            MyFolder = MyFolder & MyRegisterStaticReportCurrentNode.Attributes("name").Value
                            MyFolder = MyFolder & ".staticReport-cfg"
                            ' A report file that exists on disk is loaded directly, and its XML
                            ' node becomes the report's ClientElement.
                            If System.IO.File.Exists(MyFolder) Then
                                Dim MyReport As New QueryStaticReport(Me, MyFolder)
                                If MyReport.IsValidDocument Then
                                    MyReport.ClientElement = MyRegisterStaticReportCurrentNode
                                    MyReport.ItemLocation = mvarItemLocation & "\" & mvarItemName
                                    mvarQueryStaticReports.Add(MyReport)
                                End If
                            Else
                                ' When the report file is missing, it is recreated from the node's
                                ' own outer XML and then loaded. An invalid file is not added, and
                                ' each failure skips only that node.
                                If CreateQueryStaticReport(MyFolder, MyRegisterStaticReportCurrentNode.OuterXml) Then
                                    Dim MyReport As New QueryStaticReport(Me, MyFolder)
                                    If MyReport.IsValidDocument Then
                                        MyReport.ClientElement = MyRegisterStaticReportCurrentNode
                                        MyReport.ItemLocation = mvarItemLocation & "\" & mvarItemName
                                        mvarQueryStaticReports.Add(MyReport)
                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                Next
            End If
            Return mvarQueryStaticReports
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarClient
        End Get
    End Property

    ''' <summary>
    ''' Reading this tooltip goes through QueryStaticReports, so it can trigger the lazy load and
    ''' create report files and folders.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            mvarShortTooltip = ""
            mvarShortTooltip = mvarShortTooltip & vbCrLf
            mvarShortTooltip = mvarShortTooltip & " Name          : " & ItemName & vbCrLf
            mvarShortTooltip = mvarShortTooltip & " Objects       : " & Me.QueryStaticReports.Count.ToString
            mvarShortTooltip = mvarShortTooltip & vbCrLf
            Return mvarShortTooltip
        End Get
    End Property

    Public ReadOnly Property QueryDocument() As Garrotix.Orion.Core.CubePlayerXmlDocument
        Get
            Return mvarQueryDocument
        End Get
    End Property

    Public Property IsTempStaticReport() As Boolean
        Get
            Return mvarIsTempStaticReport
        End Get
        Set(ByVal value As Boolean)
            mvarIsTempStaticReport = value
        End Set
    End Property
    Public Property Type() As StaticReportType
        Get
            Return mvarType
        End Get
        Set(ByVal value As StaticReportType)
            mvarType = value
        End Set
    End Property
    Friend Property ClientElement() As System.Xml.XmlElement
        Get
            Return mvarClientElement
        End Get
        Set(ByVal value As System.Xml.XmlElement)
            mvarClientElement = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Registers a copy of the given report under this container. The report's outer XML is written
    ''' to location\name\&lt;report&gt;.staticReport-cfg, and a matching QueryStaticReport element
    ''' is appended to the configuration. The written file is then reloaded as a new report object,
    ''' which is what the function returns. It returns Nothing when the inputs are missing or when
    ''' the name is already registered.
    ''' </summary>
    Public Function RegisterStaticReportQuery(ByRef MyQueryStaticReport As QueryStaticReport, ByRef MyErrorInfo As ErrorInfo.VirtualErrorInfoBase) As QueryStaticReport

        Dim MyInnerXML As String = ""
        Dim MyOuterXML As String = ""

        Dim MyNewReportElement As Xml.XmlElement
        Dim MyNewFullFileName As String

        If MyQueryStaticReport.ItemRoot Is Nothing Then Return Nothing
        If mvarQueryStaticReportsElement Is Nothing Then Return Nothing

        MyOuterXML = MyQueryStaticReport.GetOuterXML
        If MyOuterXML = "" Then Return Nothing
        Dim MyNewRegisteredQueryStaticReport As QueryStaticReport = Nothing

        ' Going through the property, rather than the field, runs the lazy load. That way the
        ' duplicate check below also sees reports listed only in the configuration.
        If Me.QueryStaticReports Is Nothing Then mvarQueryStaticReports = New QueryStaticReports(Me)

        ''check if report alredy exists
        If mvarQueryStaticReports.Count > 0 Then
            Dim MyIndex As Integer
            For MyIndex = 0 To mvarQueryStaticReports.Count - 1
                ' Names are compared in upper case, so Q1 and q1 count as the same report and the
                ' second registration returns Nothing.
                If mvarQueryStaticReports(MyIndex).ItemName.ToUpper.Equals(MyQueryStaticReport.ItemName.ToUpper) Then
                    Return Nothing
                End If
            Next
        End If

        Try
            MyInnerXML = MyQueryStaticReport.GetInnerXML
            ' The $ suffix is the String type character; the path built here matches the one the
            ' QueryStaticReports property reads back.
            MyNewFullFileName = mvarItemLocation$ & "\"
            MyNewFullFileName = MyNewFullFileName & mvarItemName & "\"
            MyNewFullFileName = MyNewFullFileName & MyQueryStaticReport.ItemName
            MyNewFullFileName = MyNewFullFileName & ".staticReport-cfg"
            If CreateQueryStaticReport(MyNewFullFileName, MyOuterXML) Then
                MyNewReportElement = QueryDocument.CreateElement("QueryStaticReport")
                MyNewReportElement.setAttribute("name", MyQueryStaticReport.ItemName)
                MyNewReportElement.setAttribute("location", mvarItemLocation$ & "\" & mvarItemName)
                ' Direction is stored by its declared enum name, not its number.
                MyNewReportElement.setAttribute("Direction", DeclaredName(MyQueryStaticReport.Direction))
                MyNewReportElement.InnerXML = MyInnerXML
                mvarQueryStaticReportsElement.AppendChild(MyNewReportElement)

                ''Add it in memory.
                MyNewRegisteredQueryStaticReport = New QueryStaticReport(Me, MyNewFullFileName)
                If MyNewRegisteredQueryStaticReport.IsValidDocument Then
                    MyNewRegisteredQueryStaticReport.ClientElement = MyNewReportElement
                    MyNewRegisteredQueryStaticReport.ItemLocation = mvarItemLocation & "\" & mvarItemName
                    mvarQueryStaticReports.Add(MyNewRegisteredQueryStaticReport)
                End If
            End If
            ' The configuration is saved even when the report file could not be written. In that
            ' case Nothing is returned, because no report object was created.
            SaveDocument()
            Return MyNewRegisteredQueryStaticReport
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Requires the report to be in memory and in the configuration, matching names in upper case.
    ''' It then removes the XML element, takes the object out of the collection, deletes the report
    ''' file and saves the configuration.
    ''' </summary>
    Public Function UnRegisterStaticReportQuery(ByVal MyQueryStaticReport As QueryStaticReport, ByRef MyErrorInfo As ErrorInfo.VirtualErrorInfoBase) As Boolean
        If mvarQueryStaticReports Is Nothing Then Return False
        If mvarQueryStaticReports.Count <= 0 Then Return False
        If mvarQueryStaticReportsElement Is Nothing Then Return False
        If mvarQueryStaticReportsElement.ChildNodes Is Nothing Then Return False
        If mvarQueryStaticReportsElement.ChildNodes.Count <= 0 Then Return False

        Dim MyFound As Boolean = False
        Dim MyIndex As Integer

        For MyIndex = 0 To mvarQueryStaticReports.Count - 1
            ' Lookup in memory ignores case, and so does the XML match below.
            If mvarQueryStaticReports(MyIndex).ItemName.ToUpper.Equals(MyQueryStaticReport.ItemName.ToUpper) Then
                MyFound = True
                Exit For
            End If
        Next

        If Not MyFound Then Return False

        Dim MyCurrentNode As Xml.XmlElement = Nothing
        Try
            If MyFound Then
                MyFound = False
                Dim MyProperty As Xml.XmlAttribute
                ' Exit For leaves MyCurrentNode on the matched element, and RemoveChild below
                ' depends on that.
                For Each MyCurrentNode In mvarQueryStaticReportsElement.ChildNodes
                    If MyCurrentNode.Name = "QueryStaticReport" Then
                        If MyCurrentNode.Attributes.Count > 0 Then
                            For Each MyProperty In MyCurrentNode.Attributes
                                If MyProperty.Name = "name" AndAlso MyProperty.Value.ToUpper.Equals(MyQueryStaticReport.ItemName.ToUpper) Then
                                    MyProperty.Value = MyQueryStaticReport.ItemName
                                    MyFound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    If MyFound Then Exit For
                Next
                If Not MyFound Then Return False
                ' Removal runs in memory first and on disk afterwards. If the file delete throws,
                ' the function returns False, although the element and collection entry are
                ' already gone and the configuration has not been saved.
                mvarQueryStaticReportsElement.RemoveChild(MyCurrentNode)
                mvarQueryStaticReports.Remove(MyQueryStaticReport)
                If IO.File.Exists(MyQueryStaticReport.ItemFile) Then
                    IO.File.Delete(MyQueryStaticReport.ItemFile)
                End If
                SaveDocument()
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Renames a registered report's file and updates its name in the collection, in the container
    ''' configuration and in the report's own root element, then saves both documents. Old name Q1
    ''' in C:\R\Sales renamed to Q2 targets C:\R\Sales\Q2.staticReport-cfg.
    ''' </summary>
    Public Function RenameStaticReportQuery(ByRef MyQueryStaticReport As QueryStaticReport, ByVal MyNewName As String, ByRef MyErrorInfo As ErrorInfo.VirtualErrorInfoBase) As Boolean
        If mvarQueryStaticReportsElement Is Nothing Then Return False
        If mvarQueryStaticReportsElement.ChildNodes Is Nothing Then Return False
        If mvarQueryStaticReportsElement.ChildNodes.Count <= 0 Then Return False

        Dim MyOldName As String = MyQueryStaticReport.ItemName
        ' A new name that differs only in case returns True with no change, so a case-only rename
        ' never reaches the disk.
        If MyOldName.ToUpper.Equals(MyNewName.ToUpper) Then Return True

        Dim MyMsg As String
        Dim MyFound As Boolean = False
        Dim MyIndex As Integer
        Dim MyQueryStaticReportIndex As Integer = 0

        For MyIndex = 0 To mvarQueryStaticReports.Count - 1
            If mvarQueryStaticReports(MyIndex).ItemName.ToUpper.Equals(MyQueryStaticReport.ItemName.ToUpper) Then
                MyFound = True
                MyQueryStaticReportIndex = MyIndex
                Exit For
            End If
        Next

        If Not MyFound Then Return False

        Dim MyOldFile As String
        Dim MyNewFile As String
        Try
            MyOldFile = MyQueryStaticReport.ItemFile
            MyNewFile = MyQueryStaticReport.ItemLocation & "\"
            MyNewFile = MyNewFile & MyNewName
            MyNewFile = MyNewFile & ".staticReport-cfg"
            If Not System.IO.File.Exists(MyOldFile) Then
                MyMsg = "Static Report " & vbCrLf
                MyMsg = MyMsg & "'" & MyOldFile & "'" & vbCrLf
                MyMsg = MyMsg & "doesn't exists. " & vbCrLf
                MyMsg = MyMsg & "Cannot rename the report."
                ' A missing source file is reported to the user in a message box, and the rename
                ' is refused.
                MessageBox.Show(MyMsg, "Rename Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            If System.IO.File.Exists(MyNewFile) Then
                MyMsg = "Static Report " & vbCrLf
                MyMsg = MyMsg & "'" & MyNewFile & "'" & vbCrLf
                MyMsg = MyMsg & "already exists. " & vbCrLf
                MyMsg = MyMsg & "Cannot rename the report."
                MessageBox.Show(MyMsg, "Rename Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            ' Rename is the Visual Basic file system rename, and it moves the file before any XML
            ' changes. An exception here returns False with nothing else changed.
            Rename(MyOldFile, MyNewFile)
            If Not mvarQueryStaticReports(MyQueryStaticReportIndex) Is Nothing Then
                mvarQueryStaticReports(MyQueryStaticReportIndex).ItemName = MyNewName
                mvarQueryStaticReports(MyQueryStaticReportIndex).ItemFile = MyNewFile
            End If
            ' The passed object is updated as well, in case it is not the same instance as the
            ' collection entry.
            MyQueryStaticReport.ItemName = MyNewName
            MyQueryStaticReport.ItemFile = MyNewFile

            MyFound = False
            Dim MyCurrentNode As Xml.XmlElement = Nothing
            Dim MyProperty As Xml.XmlAttribute
            For Each MyCurrentNode In mvarQueryStaticReportsElement.ChildNodes
                If MyCurrentNode.Name = "QueryStaticReport" Then
                    If MyCurrentNode.Attributes.Count > 0 Then
                        For Each MyProperty In MyCurrentNode.Attributes
                            ' The configuration entry is matched on the old name, ignoring
                            ' case.
                            If MyProperty.Name = "name" AndAlso MyProperty.Value.ToUpper.Equals(MyOldName.ToUpper) Then
                                MyProperty.Value = MyNewName
                                MyFound = True
                                Exit For
                            End If
                        Next
                    End If
                End If
                If MyFound Then Exit For
            Next

            ' The report's own document carries its name on its root, which is updated here so
            ' that the renamed file describes itself correctly once it is saved below.
            If Not MyQueryStaticReport.ItemRoot Is Nothing AndAlso _
                MyQueryStaticReport.ItemRoot.Name = "QueryStaticReport" Then
                If MyQueryStaticReport.ItemRoot.Attributes.Count > 0 Then
                    For Each MyProperty In MyQueryStaticReport.ItemRoot.Attributes
                        If MyProperty.Name = "name" AndAlso MyProperty.Value.ToUpper.Equals(MyOldName.ToUpper) Then
                            MyProperty.Value = MyNewName
                            Exit For
                        End If
                    Next
                End If
            End If
            MyQueryStaticReport.SaveDocument()
            SaveDocument()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Writes QueryDocument back to the container's file. Any exception, such as an unwritable path
    ''' or no loaded document, gives False.
    ''' </summary>
    Public Function SaveDocument() As Boolean
        Try
            QueryDocument.Save(ItemFile)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
