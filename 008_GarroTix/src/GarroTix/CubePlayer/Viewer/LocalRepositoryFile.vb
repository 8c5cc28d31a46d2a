' Wraps one repository configuration file on disk for the start page tree. The constructors and
' Clone fill the fields from a FileInfo through InitialiseRepository, and the read-only properties
' expose the parts of the path. FileType maps the extension to a LocalRepositoryFileEnum value,
' and ShortToolTip uses that value to pick a marker folder that TTlocations splits DisplayFile on
' to build the location lines. RenameItem renames the file, gives the matching start page node a
' fresh instance and saves the start page, and only then updates its own fields. The shared Copy
' and CopyItem put a copy of a file into a folder, and CopyItem wraps the copy in a new instance.
Imports System.IO
Imports GarroTix.CP3.Expressions
Imports GarroTix.WinForms
Imports System.Windows.Forms


Namespace GarroTix.CubePlayer.Viewer
Public Class LocalRepositoryFile
    Implements ILocation

    Private mvarDisplayName As String = ""
    Private mvarDisplayLocation As String = ""
    ''' <summary>
    ''' Set only by InitialiseRepository; the IsValid property checks the disk instead of reading
    ''' this field.
    ''' </summary>
    Private mvarIsValid As Boolean
    Private mvarExtension As String = ""
    ''' <summary>
    ''' Full path; the string constructor sets it even when the file is missing, and DisplayName
    ''' then falls back to the text after its last backslash.
    ''' </summary>
    Private mvarDisplayFile As String = ""
    Private mvarShortToolTip As String = ""
    ''' <summary>
    ''' Cached result of FileType; Unknown means either not yet resolved or unmatched, so that value
    ''' is worked out again on each read.
    ''' </summary>
    Private mvarFileType As LocalRepositoryFileEnum = LocalRepositoryFileEnum.Unknown


    ''' <summary>
    ''' Leaves every field at its default; the public constructors and Clone call it before
    ''' InitialiseRepository fills the fields.
    ''' </summary>
    Private Sub New()

    End Sub


    Public Sub New(ByVal MyFileInfo As FileInfo)
        Me.New()
        InitialiseRepository(MyFileInfo)
    End Sub

    Public Sub New(ByVal MyDirectory As String)
        Me.New()
        Try
            ' Stored before the FileInfo is built, so a missing or unparsable path still keeps the
            ' given text in DisplayFile.
            mvarDisplayFile = MyDirectory
            Dim MyFileInfo As New FileInfo(MyDirectory)
            InitialiseRepository(MyFileInfo)
        Catch ex As Exception
            ' Reached when FileInfo rejects the path; the object then holds only DisplayFile.
            mvarIsValid = False
        End Try
    End Sub

    ''' <summary>
    ''' Ignores this instance's state and returns a new object built only from MyFileInfo;
    ''' RenameItem uses it to give a tree node an instance that points at the renamed path.
    ''' </summary>
    Public Function Clone(ByVal MyFileInfo As FileInfo) As LocalRepositoryFile
        Dim MyNew As New LocalRepositoryFile
        MyNew.InitialiseRepository(MyFileInfo)
        Return MyNew
    End Function

    Private Sub InitialiseRepository(ByVal MyFileInfo As FileInfo)
        Try
            ' A missing file leaves every field unchanged, so DisplayFile keeps whatever the
            ' caller set and IsValid reports False.
            If MyFileInfo.Exists Then
                mvarDisplayFile = MyFileInfo.FullName
                mvarDisplayName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
                mvarDisplayName = Replace(mvarDisplayName, "\", "")
                mvarDisplayName = Replace(mvarDisplayName, "/", "")
                ' Replace removes every occurrence of the extension text, e.g. Name
                ' 'Sales.dashboard-cfg' with Extension '.dashboard-cfg' gives 'Sales'.
                mvarDisplayName = Replace(mvarDisplayName, MyFileInfo.Extension, "")
                mvarExtension = MyFileInfo.Extension
                mvarDisplayLocation = MyFileInfo.DirectoryName
                ' Valid only when the name, folder and extension are all non-empty, so a file
                ' without an extension is not valid here.
                mvarIsValid = Not (mvarDisplayName = "" OrElse mvarDisplayLocation = "" OrElse mvarExtension = "")
            End If
        Catch ex As Exception

        End Try
    End Sub


    Public ReadOnly Property ShortToolTip() As String
        Get
            Dim patch As String = ""
            Dim folder As String = ""
            Dim location As String = ""
            Dim tempToolTip As String = ""
            ' The cache is emptied before the check, so the whole text is rebuilt from the current
            ' DisplayFile on every read.
            mvarShortToolTip = ""

            If mvarShortToolTip = "" Then

                ' Each listed type first appends its Location and Folder lines through TTlocations
                ' and then its Type line; Workspace has no case and yields an empty string.
                Select Case FileType

                    Case LocalRepositoryFileEnum.DynamicDocument
                        TTlocations("\QueryDynamicDocuments\")
                        mvarShortToolTip &= "Type         : " & My.Resources.CubePlayerLocalization.Z00005_TREE_VIEW_QUERY_NODE
                        Exit Select


                    Case LocalRepositoryFileEnum.DashBoard
                        TTlocations("\QueryDashBoards\")
                        mvarShortToolTip &= "Type         : " & My.Resources.CubePlayerLocalization.Z00006_TREE_VIEW_DASHBOARD_NODE
                        Exit Select


                    Case LocalRepositoryFileEnum.StaticReport
                        TTlocations("\QueryStaticReports\")
                        mvarShortToolTip &= "Type         : " & My.Resources.CubePlayerLocalization.Z00011_TREE_VIEW_STATIC_REPORT_NODE
                        Exit Select


                    Case LocalRepositoryFileEnum.Designers
                        TTlocations("\Designers\")
                        mvarShortToolTip &= "Type         : " & My.Resources.CubePlayerLocalization.Z00004_TREE_VIEW_DESIGNER_NODE
                        Exit Select


                    Case LocalRepositoryFileEnum.ABCAnalysis
                        TTlocations("\ABCAnalysis\")
                        mvarShortToolTip &= "Type         : " & My.Resources.CubePlayerLocalization.Z00009_TREE_VIEW_ABC
                        Exit Select


                    Case LocalRepositoryFileEnum.ControlPanel
                        TTlocations("\ControlPanel\")
                        mvarShortToolTip &= "Type         : " & My.Resources.CubePlayerLocalization.Z00010_TREE_VIEW_CONTROL_PANEL_NODE
                        Exit Select


                    ' Unknown gets only the Type line because there is no marker folder to split
                    ' on.
                    Case LocalRepositoryFileEnum.Unknown
                        mvarShortToolTip &= "Type         : " & "Unknown"
                        Exit Select
                End Select


            End If

            Return mvarShortToolTip
        End Get
    End Property
    ''' <summary>
    ''' Appends a Location line and an optional Folder line to mvarShortToolTip, so ShortToolTip
    ''' must reset that field before calling it.
    ''' </summary>
    Private Sub TTlocations(ByVal type As String)
        Dim patch As String = ""
        Dim folder As String = ""
        Dim location As String = ""
        ' Split treats the whole marker as one case-sensitive delimiter:
        ' 'C:\Repo\Designers\Sub\a.designer-cfg' split on '\Designers\' gives 'C:\Repo' and
        ' 'Sub\a.designer-cfg'.
        Dim tempLoc As String() = Split(Me.DisplayFile, type)
        If tempLoc.Length > 0 Then
            Dim tempLoc2 As String() = Split(tempLoc(0), "\")
            If tempLoc2.Length > 1 Then
                ' The last folder before the marker names the repository, 'Repo' in that example;
                ' if the marker is absent, the whole path is split and the file name itself
                ' becomes the location.
                patch = tempLoc2(tempLoc2.Length - 1)
            Else
                ' Used when the text before the marker has no backslash.
                patch = "Local files repository"
            End If
        End If

        If tempLoc.Length > 1 Then
            ' A file that sits directly in the marker folder has nothing after the marker but its
            ' own name, so no Folder line is written.
            If tempLoc(1) = Me.DisplayName & Me.Extension Then
                folder = ""
            Else
                If String.IsNullOrEmpty(tempLoc(1)) Then
                    folder = ""
                Else
                    ' Strips the trailing file name, leaving the subfolder path under the marker,
                    ' 'Sub' in the example.
                    folder = tempLoc(1).Replace("\" & Me.DisplayName & Me.Extension, "")
                End If
            End If
        End If
        mvarShortToolTip &= "Location   : " & patch
        mvarShortToolTip &= vbCrLf
        If folder <> "" Then
            mvarShortToolTip &= "Folder    : " & folder
            mvarShortToolTip &= vbCrLf
        End If
    End Sub

    Public ReadOnly Property FileType() As LocalRepositoryFileEnum
        Get

            ' Only an Unknown value is recomputed, so once an extension has matched, the stored
            ' type is returned without another lookup.
            If mvarFileType = LocalRepositoryFileEnum.Unknown Then
                Select Case mvarExtension
                    Case ".dyndoc-cfg"
                        mvarFileType = LocalRepositoryFileEnum.DynamicDocument
                        Exit Select


                    Case ".dashboard-cfg"
                        mvarFileType = LocalRepositoryFileEnum.DashBoard
                        Exit Select


                    Case ".sreport-cfg"
                        mvarFileType = LocalRepositoryFileEnum.StaticReport
                        Exit Select


                    Case ".designer-cfg"
                        mvarFileType = LocalRepositoryFileEnum.Designers
                        Exit Select


                    Case ".project-cfg"
                        mvarFileType = LocalRepositoryFileEnum.Workspace
                        Exit Select


                    Case ".abcAnalysis-cfg"
                        mvarFileType = LocalRepositoryFileEnum.ABCAnalysis
                        Exit Select


                    Case ".controlPanel-cfg"
                        mvarFileType = LocalRepositoryFileEnum.ControlPanel
                        Exit Select
                    Case Else
                        mvarFileType = LocalRepositoryFileEnum.Unknown
                        Exit Select
                End Select
            End If
            Return mvarFileType
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            ' Fallback for objects whose file did not exist at construction: it takes everything
            ' after the last backslash, extension included, e.g. 'C:\Repo\a.sreport-cfg' gives
            ' 'a.sreport-cfg', and caches the result.
            If mvarDisplayName = "" And mvarDisplayFile <> "" Then
                If InStrRev(mvarDisplayFile, "\", , CompareMethod.Text) > 0 Then
                    mvarDisplayName = Mid(mvarDisplayFile, InStrRev(mvarDisplayFile, "\", , CompareMethod.Text) + 1, mvarDisplayFile.Length)
                    Return mvarDisplayName
                Else
                    Return mvarDisplayName
                End If
            Else
                Return mvarDisplayName
            End If
        End Get
    End Property

    Public ReadOnly Property DisplayLocation() As String
        Get
            Return mvarDisplayLocation
        End Get
    End Property

    Public ReadOnly Property Extension() As String
        Get
            Return mvarExtension
        End Get
    End Property

    Public ReadOnly Property DisplayFile() As String
        Get
            Return mvarDisplayFile
        End Get
    End Property

    Public ReadOnly Property IsValid() As Boolean
        Get
            ' Checks the disk on every read rather than using mvarIsValid, so it turns False as
            ' soon as the file is deleted or moved away.
            If mvarDisplayFile = "" Then
                Return False
            Else
                If File.Exists(mvarDisplayFile) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns False without touching the disk when the name is empty or unchanged, the file,
    ''' extension or folder is missing, or the target name already exists; any exception also yields
    ''' False.
    ''' </summary>
    Public Function RenameItem(ByVal MyNewName As String) As Boolean
        Dim MyNewPathFileName As String = ""

        Try
            If MyNewName Is Nothing Then
                Return False
            ElseIf MyNewName = "" Then
                Return False
            ElseIf DisplayName.Equals(MyNewName) Then
                Return False
            Else

                Dim MyCurrPath As New FileInfo(DisplayFile)

                If MyCurrPath.Exists = False Then
                    Return False
                End If

                If mvarExtension = "" Then
                    Return False
                End If

                If mvarDisplayLocation = "" Then
                    Return False
                End If

                ' The new path keeps the current folder and the stored extension, e.g.
                ' 'C:\Repo\Old.sreport-cfg' renamed to 'New' targets 'C:\Repo\New.sreport-cfg'.
                MyNewPathFileName = MyCurrPath.DirectoryName & "\" & MyNewName & mvarExtension


                If MyNewPathFileName = "" Then
                    Return False
                End If

                'if user try to overlap some existing dashboard.
                Dim MyNewPath As New FileInfo(MyNewPathFileName)
                If MyNewPath.Exists Then
                    Return False
                End If
            End If

            ' RenameFile takes only the new file name, not a path, so the file stays in its
            ' folder.
            Microsoft.VisualBasic.FileIO.FileSystem.RenameFile(DisplayFile, MyNewName & mvarExtension)


            ' in start page loop all nodes and find for node with this file then make new LocalRepositoryFile,set it to node and mark save for startpage
            Try
                ' This scan matches on Me.DisplayFile, which still holds the old path, so it must
                ' run before mvarDisplayFile is updated below; errors here are ignored and do not
                ' stop the rename.
                For Each level As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    If level.LevelType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevelTypeEnum.Local AndAlso level.SuperNodes.Count > 0 Then
                        For Each node As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode In level.SuperNodes
                            If Not node.Tag Is Nothing Then
                                If node.Tag.GetType() Is GetType(LocalRepositoryFile) Then
                                    Dim l As LocalRepositoryFile = CType(node.Tag, LocalRepositoryFile)
                                    ' Paths are compared case-insensitively; if the tag is this
                                    ' very instance, the clone replaces it and the node no longer
                                    ' refers to this object.
                                    If l.DisplayFile.ToUpper().Equals(Me.DisplayFile.ToUpper()) Then
                                        node.Tag = l.Clone(New FileInfo(MyNewPathFileName))
                                        ' Leaves the whole scan after the first matching node.
                                        Exit Try
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
            End Try


            ' Persists the start page with the updated node tag.
            FormMain.MainForm.DCStartPage.StartPage.SaveReport(True)

            ' DisplayLocation and Extension stay correct as they are, because the rename changes
            ' neither the folder nor the extension.
            mvarDisplayFile = MyNewPathFileName
            mvarDisplayName = MyNewName
            mvarShortToolTip = ""

            Return True
        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the copy or the wrapping throws; the error is passed to
    ''' GarroTix.Utility.Ostalo.E.
    ''' </summary>
    Public Shared Function CopyItem(ByVal sourceFile As String, ByVal destinationFolder As String) As LocalRepositoryFile
        Dim result As LocalRepositoryFile = Nothing
        Try


            Dim WorkingFile As String = Copy(sourceFile, destinationFolder)

            ' Copy handles its own errors and may return a path even when no copy was made; the
            ' constructor then finds no file and leaves the fields empty, while a Nothing path
            ' makes FileInfo throw, so the result stays Nothing.
            result = New LocalRepositoryFile(New FileInfo(WorkingFile))

        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
        Return result
    End Function

    Public Shared Function Copy(ByVal sourceFile As String, ByVal destinationFolder As String) As String
        Dim result As String = Nothing

        Try
            Dim workingFile As String = sourceFile
            Dim sourceInfo As FileInfo = New FileInfo(workingFile)

            ' VB does not escape backslashes, so this yields two separators, e.g.
            ' 'D:\Repo\\a.designer-cfg'.
            result = String.Format("{0}\\{1}", destinationFolder, sourceInfo.Name)
            If File.Exists(result) Then
                ' When the plain name is taken, LocalRepositoryFolder.GetCopyFileName chooses the
                ' target path instead.
                result = LocalRepositoryFolder.GetCopyFileName(destinationFolder, sourceInfo.Name, "", 100000)
            End If

            ' File.Copy does not overwrite, so it throws if the target exists; the error is logged
            ' and the computed path is still returned.
            File.Copy(workingFile, result)

        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Setting this only changes the stored folder. The file is not moved and DisplayFile keeps its
    ''' value, and RenameItem builds its target path from the file's own folder.
    ''' </summary>
    Public Property Location() As String Implements ILocation.Location
        Get
            ' Shares its field with DisplayLocation, so a value set here is what DisplayLocation
            ' returns.
            Return mvarDisplayLocation
        End Get
        Set(ByVal value As String)
            mvarDisplayLocation = value
        End Set
    End Property


End Class
End Namespace
