' Represents one catalog file on disk. It records the file's full path, bare name, folder and
' extension, and classifies the file by its extension into a catalog object type; that type drives
' the tooltip text and decides whether the file counts as executable. Both constructors and Clone
' go through InitialiseRepository, which fills the fields only when the file exists. RenameItem
' renames the file on disk, then repoints matching start-page tree nodes and updates its own path
' and name last. GetTableStyle and GetCPGraph2DSetting copy the file into a fresh GUID-named
' folder under the workspace mail directory and parse the XML from that copy.
#Region " Imports "
Imports System.IO
Imports System.Xml
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.ReportingServices
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Utility
Imports Garrotix.Orion.Core
#End Region 'Imports

Namespace GarroTix.CubePlayer.Viewer
Public Class CPCatalogFile
Implements ILocation

    ' variable for internal use

    Private mvarCPCatalogFolder As CPCatalogFolder    'local copy
    ''' <summary>
    ''' Name without folder or extension when filled by InitialiseRepository; when it is still
    ''' empty, DisplayName fills it lazily from mvarDisplayFile.
    ''' </summary>
    Private mvarDisplayName As String = ""
    ''' <summary>
    ''' Taken from FileInfo.DirectoryName; RenameItem builds the new path from it and refuses to
    ''' rename while it is empty.
    ''' </summary>
    Private mvarDisplayLocation As String = "" ' location without file name
    Private mvarIsValid As Boolean
    ''' <summary>
    ''' Includes the leading dot, for example ".measure-cfg", and is compared as-is against the
    ''' fixed strings in FileType.
    ''' </summary>
    Private mvarExtension As String = "" ' file type
    ''' <summary>
    ''' Full path; written by the string constructor, InitialiseRepository, RenameItem and the
    ''' Location setter, and read by IsValid, the rename logic and both XML readers.
    ''' </summary>
    Private mvarDisplayFile As String = "" ' fields is DisplayLocation and DisplayName
    ''' <summary>
    ''' Built on the first ShortToolTip read and reused afterwards; RenameItem clears it so the next
    ''' read picks up the new name and path.
    ''' </summary>
    Private mvarShortToolTip As String = ""  'local copy
    ''' <summary>
    ''' Unknown here means "not classified yet"; FileType resolves it lazily from mvarExtension.
    ''' </summary>
    Private mvarFileType As CPCatalogObjectTypeEnum = CPCatalogObjectTypeEnum.Unknown  'local copy

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()
        ' Leaves every field at its default; the public constructors and Clone build on this empty
        ' state.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="MyFileInfo"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal MyFileInfo As FileInfo)
        Me.New()
        ' If the file does not exist, InitialiseRepository returns early and every field keeps its
        ' empty default.
        InitialiseRepository(MyFileInfo)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="MyDirectory"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal MyDirectory As String)
        Me.New()
        Try
            ' The raw path is stored first so DisplayFile, Location and the DisplayName fallback
            ' still have it when the file is missing or the FileInfo constructor throws on a
            ' malformed path.
            mvarDisplayFile = MyDirectory
            Dim tempFileInfo As FileInfo
            tempFileInfo = New System.IO.FileInfo(MyDirectory)
            InitialiseRepository(tempFileInfo)
        Catch ex As Exception
            ' Reached only when the FileInfo constructor throws, because InitialiseRepository
            ' swallows its own exceptions.
            mvarIsValid = False
        End Try
    End Sub

    ''' <summary>
    ''' This method clone this RepositoryFile
    ''' </summary>
    ''' <param name="MyFileInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Clone(ByVal MyFileInfo As FileInfo) As CPCatalogFile
        ' The clone is built solely from MyFileInfo and copies nothing from this instance;
        ' RenameItem uses it to get an object for the renamed path.
        Clone = New CPCatalogFile
        Clone.InitialiseRepository(MyFileInfo)
    End Function

    ''' <summary>
    ''' gets the Local Repository File object based on the specified
    '''     file path.
    ''' 
    ''' </summary>
    ''' <param name="MyFileInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLocalRepositoryFile(ByVal MyFileInfo As FileInfo) As LocalRepositoryFile
        GetLocalRepositoryFile = New LocalRepositoryFile(MyFileInfo)
    End Function

    Public Function GetLocalRepositoryFile() As LocalRepositoryFile
        ' Passes the stored path string rather than a FileInfo, so it works even when the file was
        ' never found.
        GetLocalRepositoryFile = New LocalRepositoryFile(Me.mvarDisplayFile)
    End Function

    ''' <summary>
    ''' validates if this repository object is a file
    '''     and its path is valid. If the file does exist,
    '''     properties of this object that holds information
    '''     about the current Repository File object will
    '''     be filled.
    ''' </summary>
    ''' <param name="MyFileInfo"></param>
    ''' <remarks></remarks>
    Private Sub InitialiseRepository(ByVal MyFileInfo As FileInfo)
        Try
            ' A missing file leaves all fields as they were, so a new instance stays empty.
            If Not MyFileInfo.Exists Then
                Exit Sub
            End If
            mvarDisplayFile = MyFileInfo.FullName
            ' FileInfo.Name already excludes the folder, so the directory and separator
            ' replacements normally change nothing. The extension replacement removes every
            ' occurrence of that text in the name, not only the trailing one.
            mvarDisplayName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            mvarDisplayName = Replace(mvarDisplayName, "\", "")
            mvarDisplayName = Replace(mvarDisplayName, "/", "")
            mvarDisplayName = Replace(mvarDisplayName, MyFileInfo.Extension, "")
            mvarExtension = MyFileInfo.Extension
            mvarDisplayLocation = MyFileInfo.DirectoryName
            mvarIsValid = mvarDisplayName <> "" And mvarDisplayLocation <> "" And mvarExtension <> ""
        Catch ex As Exception
        End Try
    End Sub

#Region " Public Properties "

    Public ReadOnly Property FileType() As CPCatalogObjectTypeEnum
        Get
            ' Classification runs once per instance; an unrecognised extension stays Unknown, and
            ' the Select is then repeated on each read. Example: ".dashboard-cfg" maps to
            ' Dashboard.
            If (mvarFileType = CPCatalogObjectTypeEnum.Unknown) Then
                Select Case mvarExtension
                    Case ".localset-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.LocalSet
                    Case ".measure-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.Measure
                    Case ".member-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.Member
                    Case ".namedset-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.NamedSet
                    Case ".abcAnalysis-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.ABC
                    Case ".dashboard-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.Dashboard
                    Case ".dyndoc-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.DynamicDocument
                    Case ".designer-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.Designer
                    Case ".sreport-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.StaticReport
                    Case ".graphstyle-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.GraphStyle
                    Case ".tablestyle-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.TableStyle
                    Case ".graphsetting-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.GraphSetting
                    Case ".controlPanel-cfg"
                        mvarFileType = CPCatalogObjectTypeEnum.ControlPanel
                End Select
            End If
            FileType = mvarFileType
        End Get
    End Property
    Public ReadOnly Property DisplayName() As String
        Get
            ' Fallback for an instance whose file was missing at construction. It takes the text
            ' after the last backslash, so "C:\Cat\Sales.dyndoc-cfg" gives "Sales.dyndoc-cfg",
            ' with the extension kept. A path with no backslash leaves the name empty.
            If mvarDisplayName = "" And mvarDisplayFile <> "" Then
                If InStrRev(mvarDisplayFile, "\", , CompareMethod.Text) > 0 Then
                    ' Mid is given the whole string length as its count; asking for more
                    ' characters than remain simply returns the rest of the string.
                    mvarDisplayName = Mid(mvarDisplayFile, InStrRev(mvarDisplayFile, "\", , CompareMethod.Text) + 1, mvarDisplayFile.Length)
                    DisplayName = mvarDisplayName
                Else
                    DisplayName = mvarDisplayName
                End If
            Else
                DisplayName = mvarDisplayName
            End If

        End Get
    End Property
    Public ReadOnly Property DisplayLocation() As String
        Get
            DisplayLocation = mvarDisplayLocation
        End Get
    End Property
    Public ReadOnly Property Extension() As String
        Get
            Extension = mvarExtension
        End Get
    End Property
    Public ReadOnly Property DisplayFile() As String
        Get
            DisplayFile = mvarDisplayFile
        End Get
    End Property
    Public ReadOnly Property IsValid() As Boolean
        Get
            ' Checks the disk on every read instead of using a stored flag, so it reflects renames
            ' or deletions done elsewhere; an empty path is invalid.
            If mvarDisplayFile = "" Then
                IsValid = False
            Else
                If File.Exists(mvarDisplayFile) Then
                    IsValid = True
                Else
                    IsValid = False
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property IsExecutable() As Boolean
        Get
            ' The executable types are ABC, Dashboard, Designer, DynamicDocument and StaticReport;
            ' only these make RenameItem update start-page nodes and save the start page.
            If FileType = CPCatalogObjectTypeEnum.ABC Then
                Return True
            ElseIf FileType = CPCatalogObjectTypeEnum.Dashboard Then
                Return True
            ElseIf FileType = CPCatalogObjectTypeEnum.Designer Then
                Return True
            ElseIf FileType = CPCatalogObjectTypeEnum.DynamicDocument Then
                Return True
            ElseIf FileType = CPCatalogObjectTypeEnum.StaticReport Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property IsDeleteable() As Boolean
        Get
            ' Depends only on the main form's licence flag, not on anything about this file.
            Return FormMain.MainForm.IsMasterLicence
        End Get
    End Property


    Public ReadOnly Property ShortToolTip() As String
        Get
            ' short tooltip when mouse move over item

            If mvarShortToolTip = "" Then
                ' The text is fixed when first built, using DisplayName and FileType as they are
                ' at that moment, and stays cached until RenameItem clears it.
                mvarShortToolTip = mvarShortToolTip & "Name       : " & DisplayName & vbNewLine
                mvarShortToolTip = mvarShortToolTip & "Source     : Master Catalog"
                If mvarDisplayFile <> "" Then
                    mvarShortToolTip = mvarShortToolTip & vbNewLine
                    mvarShortToolTip = mvarShortToolTip & "Location   : " & mvarDisplayFile
                End If
                Select Case FileType
                    Case CPCatalogObjectTypeEnum.DynamicDocument
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : Dynamic document"
                    Case CPCatalogObjectTypeEnum.Dashboard
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : Dashboard"
                    Case CPCatalogObjectTypeEnum.StaticReport
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : StaticReport"
                    Case CPCatalogObjectTypeEnum.Designer
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : CubePlayer Designer"
                    Case CPCatalogObjectTypeEnum.ABC
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : ABC+ Analysis"
                    Case CPCatalogObjectTypeEnum.GraphStyle
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : Graph Style"
                    Case CPCatalogObjectTypeEnum.GraphSetting
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : Graph Setting"
                    Case CPCatalogObjectTypeEnum.TableStyle
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : Table Style"
                    Case CPCatalogObjectTypeEnum.LocalSet
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : Local Calculated Set"
                    Case CPCatalogObjectTypeEnum.Measure
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : Calculated Measure"
                    Case CPCatalogObjectTypeEnum.Member
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : Calculated Member"
                    Case CPCatalogObjectTypeEnum.NamedSet
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : NamedSet"
                    ' Unknown also covers any extension the FileType Select does not recognise.
                    Case CPCatalogObjectTypeEnum.Unknown
                        mvarShortToolTip = mvarShortToolTip & vbNewLine
                        mvarShortToolTip = mvarShortToolTip & "Type         : Unknown"
                End Select
            End If
            ShortToolTip = mvarShortToolTip
        End Get
    End Property

#End Region 'Public Properties

#Region " Public Methods "

    ''' <summary>
    ''' This method rename repository file
    ''' </summary>
    ''' <param name="MyNewName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RenameItem(ByVal MyNewName As String) As Boolean
        Dim MyNewFilePath As String = ""
        Try

            ' Each guard returns False before anything on disk is touched.
            If MyNewName Is Nothing Then
                Return False
            End If
            If MyNewName = "" Then
                Return False
            End If
            ' Ordinal, case-sensitive comparison with the current name, so a name that differs
            ' only in letter case passes this guard.
            If Me.DisplayName.Equals(MyNewName) Then
                Return False
            End If

            Dim FI As New System.IO.FileInfo(DisplayFile)
            If FI.Exists = False Then
                Return False
            End If
            If Me.mvarExtension = "" Then
                Return False
            End If
            If Me.mvarDisplayLocation = "" Then
                Return False
            End If
            ' Example: location "C:\Cat", new name "Q1" and extension ".sreport-cfg" give
            ' "C:\Cat\Q1.sreport-cfg". The file stays in the same folder with the same extension.
            MyNewFilePath = Me.mvarDisplayLocation & "\" & MyNewName & Me.mvarExtension
            If MyNewFilePath = "" Then
                Return False
            End If
            FI = New System.IO.FileInfo(MyNewFilePath)

            If FI.Exists Then
                Return False    ' File with the new name already exists, stop rename.
            End If

            ' RenameFile takes only the new file name, not a path. If it throws, the outer Catch
            ' returns False and this object's fields keep the old values.
            FileIO.FileSystem.RenameFile(DisplayFile, MyNewName & mvarExtension)
            If IsExecutable Then
                Try
                    ' Nadji dugmice u Main tabu koji linkuju na ovaj item
                    For Each MyTreeLevel As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                        ' Only first-leaves levels are scanned. Paths are compared
                        ' case-insensitively because a node's tag may hold a separate
                        ' CPCatalogFile instance for the same file. Exit Try stops at the first
                        ' match, so at most one node is repointed, and any error in the scan is
                        ' swallowed without cancelling the rename.
                        If (MyTreeLevel.LevelType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevelTypeEnum.FirstLeavesLevel) AndAlso (MyTreeLevel.SuperNodes.Count > 0) Then
                            For Each SN As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode In MyTreeLevel.SuperNodes
                                If Not SN.Tag Is Nothing AndAlso SN.Tag.GetType Is GetType(CPCatalogFile) Then
                                    Dim TagRepFile As CPCatalogFile = DirectCast(SN.Tag, CPCatalogFile)
                                    If TagRepFile.DisplayFile.ToUpper.Equals(Me.DisplayFile.ToUpper) Then
                                        ' The file has already been renamed at this point, so the
                                        ' clone's InitialiseRepository finds it and fills every
                                        ' field for the new path.
                                        SN.Tag = TagRepFile.Clone(New FileInfo(MyNewFilePath))
                                        Exit Try
                                    End If
                                End If
                            Next SN
                        End If
                    Next MyTreeLevel
                Catch ex As Exception
                End Try
                ' Persists the start page after the tag swap; it runs for every executable file,
                ' whether or not a node matched.
                FormMain.MainForm.DCStartPage.StartPage.SaveReport(True)
            End If
            ' Fields are updated only after the node scan, because that scan compares node paths
            ' against the old DisplayFile. Location and extension need no update since neither
            ' changes.
            mvarDisplayFile = MyNewFilePath
            mvarDisplayName = MyNewName
            mvarShortToolTip = ""   ' reset tooltip
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function GetTableStyle() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting

        ' The file is copied into a fresh GUID-named folder and always named DisplayName plus
        ' ".tablestyle-cfg", whatever its real extension. The copy is left on disk and its path is
        ' handed to QueryTableSetting. Any exception ends in the Nothing return at the bottom.
        Try
            Dim AssemblyName As String = ""
            Dim XMLConfigDir As String = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
            Dim XMLDirInfo As New DirectoryInfo(XMLConfigDir)
            ' Delete previous content from mail directory
            If XMLDirInfo.Exists Then XMLDirInfo.Delete(True)
            ' Create new temp directory
            XMLDirInfo.Create()
            ' Copy file to mail directory
            AssemblyName = XMLConfigDir & "\" & DisplayName & ".tablestyle-cfg"
            File.Copy(DisplayFile, AssemblyName)
            Dim ErrorInfoMessage As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            ' Load the xmlstring
            Dim XmlString As String = XMLHelper.ReadFile(AssemblyName, ErrorInfoMessage)
            ' An empty read means the copy could not be loaded; a warning naming the copy's path
            ' is shown and no setting is returned.
            If XmlString = "" Then
                Ostalo.Msg(Me, Nothing, Ostalo.MsgType.Warning, AssemblyName)
                Return Nothing
            End If
            Dim xmlDocument As New CubePlayerXmlDocument
            xmlDocument.LoadXml(XmlString)
            ' Only the first QueryTableStyle element found anywhere in the document is used; one
            ' with no child nodes yields Nothing.
            Dim xmlNodeList As XmlNodeList = xmlDocument.GetElementsByTagName("QueryTableStyle")
            If (xmlNodeList.Count <= 0) Then
                Return Nothing
            End If
            Dim mySet As XmlNode = xmlNodeList.Item(0)
            If (Not mySet.Name = "QueryTableStyle") Then
                Return Nothing
            End If

            If mySet.ChildNodes.Count <= 0 Then
                Return Nothing
            End If
            ' The setting receives the whole document, the chosen node and the copy's path, and is
            ' returned only if it reports itself as a valid document.
            Dim NewCalSet As New QueryTableSetting(xmlDocument, mySet, AssemblyName)
            If Not NewCalSet.IsValidDocument Then
                Return Nothing
            Else
                Return NewCalSet
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Function GetCPGraph2DSetting() As String

        Try

            ' Holds the result; the empty string doubles as the failure value on every early
            ' return and on exceptions.
            Dim MyEqualRowID As String = ""
            Dim AssemblyName As String = ""
            Dim XMLConfigDir As String = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
            Dim XMLDirInfo As New DirectoryInfo(XMLConfigDir)
            ' Delete previous content from mail directory
            If XMLDirInfo.Exists Then XMLDirInfo.Delete(True)
            ' Create new temp directory
            XMLDirInfo.Create()

            ' Works like GetTableStyle: the copy is named DisplayName plus ".graphsetting-cfg" in
            ' a new GUID folder, but here it is removed right after reading, and any error during
            ' removal is ignored.
            AssemblyName = XMLConfigDir & "\" & DisplayName & ".graphsetting-cfg"
            File.Copy(DisplayFile, AssemblyName)
            Dim ErrorInfoMessage As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            ' Load the xmlstring
            Dim XmlString As String = XMLHelper.ReadFile(AssemblyName, ErrorInfoMessage)
            ' Remove the temporary copy; only the string read from it is needed below.
            Try
                XMLDirInfo.Delete(True)
            Catch
            End Try
            If XmlString = "" Then
                Ostalo.Msg(Me, Nothing, Ostalo.MsgType.Warning, AssemblyName)
                Return MyEqualRowID
            End If
            Dim xmlDocument As New CubePlayerXmlDocument
            xmlDocument.LoadXml(XmlString)
            ' The element name is the runtime name of the CPGraph2DSetting type, so renaming that
            ' class changes which element is looked for.
            Dim xmlNodeList As XmlNodeList = xmlDocument.GetElementsByTagName(GetType(CPGraph2DSetting).Name)
            If (xmlNodeList.Count <= 0) Then
                Return MyEqualRowID
            End If
            Dim mySet As XmlNode = xmlNodeList.Item(0)
            If (Not mySet.Name = GetType(CPGraph2DSetting).Name) Then
                Return MyEqualRowID
            End If

            If mySet.ChildNodes.Count <= 0 Then
                Return MyEqualRowID
            End If
            ' Returns the element's inner markup without its own tag, so
            ' "<CPGraph2DSetting><A/></CPGraph2DSetting>" yields "<A/>".
            MyEqualRowID = mySet.InnerXml
            Return MyEqualRowID
        Catch ex As Exception
        End Try
        Return ""
    End Function

#End Region 'Public Methods
    ''' <summary>
    ''' Maps ILocation.Location to the stored full path; the setter changes only that path and
    ''' leaves the name, folder, extension, cached type and tooltip as they were.
    ''' </summary>
    Public Property Location() As String Implements ILocation.Location
        Get
            Return mvarDisplayFile
        End Get
        Set(ByVal value As String)
            mvarDisplayFile = value
        End Set
    End Property

End Class
End Namespace
