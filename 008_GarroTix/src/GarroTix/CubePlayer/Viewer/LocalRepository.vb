' Keeps a list of local repository roots and, for each root, a fixed set of typed subfolders, with
' lookups by location, folder type and path. Constructing a LocalRepository checks its root
' directory at once, may ask the user whether to create it, and then creates the standard
' subdirectories and sets IsValid. The root folder list for each repository is built lazily on
' first access. Path lookups run from the collection into each repository and then recursively
' down each folder tree. GetFoldersByType filters repositories differently depending on the
' product edition reported by the main form.
Namespace GarroTix.CubePlayer.Viewer

    ''' <summary>
    ''' Typed list of LocalRepository objects built on CollectionBase. The string-keyed members
    ''' treat DisplayLocation as the key and compare it case-insensitively.
    ''' </summary>
    Public Class LocalRepositories
        Inherits CollectionBase

        '*** Public Function Add (Replacement for Collection's Add Method)
        Public Function Add(ByVal MyCategory As LocalRepository, _
                            Optional ByVal MyCheck As Boolean = True) As Integer

            ' With MyCheck set, a repository whose DisplayLocation already exists in the list
            ' under any letter case is not appended again. For example, "D:\Repo" and "d:\REPO"
            ' count as the same key.
            If MyCheck Then
                If CheckingExistingItem(MyCategory.DisplayLocation) = False Then
                    Insert(Me.List.Count, MyCategory)
                    Return MyBase.List.Count - 1
                Else
                    ' The duplicate is not stored. The result is the list index of the object that
                    ' was passed in, found by IndexOf.
                    Return IndexOf(MyCategory)
                End If
            Else
                ' With MyCheck False, nothing is checked, so several entries can share one
                ' location. Insert at the current Count appends to the end, so the new index is
                ' Count - 1.
                Insert(Me.List.Count, MyCategory)
                Return MyBase.List.Count - 1
            End If


        End Function

        '*** Public Sub Insert (Replacement for Collection's Insert Method)
        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As LocalRepository)

            MyBase.List.Insert(MyIndex, MyCategory)

        End Sub

        '*** Public Default
        Public Default ReadOnly Property Item(ByVal Index As Integer) As LocalRepository
            Get
                Return CType(MyBase.List.Item(Index), LocalRepository)
            End Get
        End Property

        ''' <summary>
        ''' Looks up a repository by location, ignoring case, by scanning in list order. It returns
        ''' the first match, or Nothing when the list is empty or no entry matches.
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal Mykey As String) As LocalRepository
            Get

                Dim i As Integer
                Dim MyDataCollFolder As LocalRepository

                If MyBase.Count <= 0 Then
                    Return Nothing
                End If

                For i = 0 To Me.Count - 1
                    MyDataCollFolder = Item(i)
                    ' Both sides are upper-cased before Equals, which makes the match
                    ' case-insensitive.
                    If MyDataCollFolder.DisplayLocation.ToUpper.Equals(Mykey.ToUpper) Then
                        Return MyDataCollFolder
                    End If
                Next

                Return Nothing

            End Get
        End Property

        '*** Public Sub Remove (Replacement for Collection's Remove Method)
        Public Sub Remove(ByVal Category As LocalRepository)
            MyBase.List.Remove(Category)
        End Sub

        '*** Public Function Contains
        Public Function Contains(ByVal Category As LocalRepository) As Boolean
            Return MyBase.List.Contains(Category)
        End Function

        '*** Public Function IndexOf
        Public Function IndexOf(ByVal Category As LocalRepository) As Integer
            Return MyBase.List.IndexOf(Category)
        End Function

        ''' <summary>
        ''' Uses the same case-insensitive location comparison as the string indexer. Add relies on
        ''' it to decide whether an entry is a duplicate.
        ''' </summary>
        Friend Function CheckingExistingItem(ByVal Key As String) As Boolean

            Dim i As Integer
            Dim MyDataCollFolder As LocalRepository

            If MyBase.Count <= 0 Then
                Return False
            End If

            For i = 0 To Me.Count - 1
                MyDataCollFolder = Item(i)
                If MyDataCollFolder.DisplayLocation.ToUpper.Equals(Key.ToUpper) Then
                    Return True
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Collects the valid top-level folders of the given type. Only each repository's root
        ''' folder list is searched, never nested folders.
        ''' </summary>
        Public Function GetFoldersByType(ByVal MyType As LocalRepositoryFileEnum) As LocalRepositoryFolders

            Dim MyFolders As New LocalRepositoryFolders()
            Dim MyRepository As LocalRepository
            Dim MyFolder As LocalRepositoryFolder
            Dim MyOtherFolder As LocalRepositoryFolder

            For Each MyRepository In Me
                ' In the Viewer edition, only repositories whose directory name is exactly
                ' "LocalRepository" contribute. Each of them adds every valid folder of the
                ' requested type.
                If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Viewer Then
                    If MyRepository.DisplayName = "LocalRepository" Then
                        For Each MyFolder In MyRepository.LocalRepositoryFolders
                            If MyFolder.FolderType = MyType Then
                                If MyFolder.IsValid Then
                                    MyFolders.Add(MyFolder, True)
                                End If
                            End If
                        Next
                    End If
                Else
                    ' In other editions, every repository is searched. Each one contributes at
                    ' most its first valid folder of the requested type.
                    For Each MyOtherFolder In MyRepository.LocalRepositoryFolders
                        If MyOtherFolder.FolderType = MyType Then
                            If MyOtherFolder.IsValid Then
                                MyFolders.Add(MyOtherFolder, True)
                                ' Exit For stops after the first hit, so each repository adds at
                                ' most one folder here.
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next

            Return MyFolders

        End Function

        ''' <summary>
        ''' Asks every repository in turn and keeps overwriting the result on each hit. If several
        ''' repositories contain the path, the folder from the last one in list order is returned.
        ''' The result is Nothing when none match.
        ''' </summary>
        Public Function FindRepositoryFolderByPath(ByVal path As String) As LocalRepositoryFolder
            Dim foundRepositoryFolder As LocalRepositoryFolder
            Dim resultRepositoryFolder As LocalRepositoryFolder = Nothing
            foundRepositoryFolder = Nothing
            Dim repository As LocalRepository
            For Each repository In Me
                foundRepositoryFolder = repository.FindRepositoryFolderByPath(path)
                If (Not foundRepositoryFolder Is Nothing) Then resultRepositoryFolder = foundRepositoryFolder
            Next
            Return resultRepositoryFolder
        End Function

    End Class

    ''' <summary>
    ''' One repository root directory. Its paths and validity are fixed by the constructor, while
    ''' the folder list, the ABC analysis client and the tooltip are each created on first use.
    ''' </summary>
    Public Class LocalRepository

        'Variables
        Private mvarDisplayName As String
        Private mvarDisplayLocation As String
        Private mvarIsValid As Boolean

        Private mvarWorkspaceDirectory As String
        Private mvarDashBoardDirectory As String
        Private mvarDynamicDocumentDirectory As String
        Private mvarStaticReportDirectory As String
        Private mvarEditorsDirectory As String
        Private mvarDesignersDirectory As String
        Private mvarABCAnalysisDirectory As String
        Private mvarControlPanelDirectory As String
        Private mvarLocalRepositoryFolders As LocalRepositoryFolders
        Private mvarShortToolTip As String

        ''' <summary>
        ''' Created on first read of ABCAnalysisClient and reused after that.
        ''' </summary>
        Private mvarABCAnalysisClient As GarroTix.BIAnalysis.ABC.ABCAnalysisClient

        ''' <summary>
        ''' Stores the location and clears the path fields to empty strings before
        ''' InitialiseRepository runs. If initialisation stops early, the directory properties
        ''' therefore return "".
        ''' </summary>
        Public Sub New(ByVal MyDirectory As String)
            MyBase.New()

            mvarDisplayLocation = MyDirectory
            mvarDisplayName = ""
            mvarWorkspaceDirectory = ""
            mvarDashBoardDirectory = ""
            mvarDynamicDocumentDirectory = ""
            mvarStaticReportDirectory = ""
            mvarDesignersDirectory = ""
            mvarABCAnalysisDirectory = ""
            mvarControlPanelDirectory = ""
            mvarShortToolTip = ""

            InitialiseRepository()

        End Sub

        ''' <summary>
        ''' Validates or creates the root directory and derives the standard subdirectory paths.
        ''' IsValid becomes True only when the root exists and all six subdirectories exist or were
        ''' created without error.
        ''' </summary>
        Private Sub InitialiseRepository()

            Dim RepositoryInfo As System.IO.DirectoryInfo
            Dim MyAnswer As String

            ' Starts as False so that every early exit and every failure leaves the repository
            ' invalid.
            mvarIsValid = False

            Try
                ' A Nothing or empty location exits at once, leaving IsValid False and every path
                ' empty.
                If mvarDisplayLocation Is Nothing Then
                    Exit Sub
                End If

                If mvarDisplayLocation.Equals(String.Empty) Then
                    Exit Sub
                End If

                RepositoryInfo = New System.IO.DirectoryInfo(mvarDisplayLocation)

                ' A missing root makes the constructor show a modal Yes/No prompt. Answering No
                ' leaves the repository invalid.
                If RepositoryInfo.Exists = False Then
                    MyAnswer = "                                        " & My.Resources.CubePlayerLocalization.Z00139_LOCAL_REPOSITORY & ":" & ControlChars.CrLf & ControlChars.CrLf & _
                                "                                                  " & mvarDisplayLocation & _
                                ControlChars.CrLf & ControlChars.CrLf & _
                                "                                        " & My.Resources.CubePlayerLocalization.Z00139_LOCAL_REPOSITORY_1 & ". " & ControlChars.CrLf & ControlChars.CrLf & _
                                "                                        " & My.Resources.CubePlayerLocalization.Z00139_LOCAL_REPOSITORY_2 & "?" & _
                                "                                            "

                    If MessageBox.Show(MyAnswer, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Try
                            System.IO.Directory.CreateDirectory(mvarDisplayLocation)
                            ' A new DirectoryInfo is created after CreateDirectory because the
                            ' earlier instance keeps the Exists value it read before the directory
                            ' was made. Without it, the check below would still see False.
                            RepositoryInfo = New System.IO.DirectoryInfo(mvarDisplayLocation)
                        Catch ex As Exception
                            MyAnswer = "                    " & My.Resources.CubePlayerLocalization.Z00139_LOCAL_REPOSITORY & ":" & ControlChars.CrLf & ControlChars.CrLf & _
                                        "                    " & mvarDisplayLocation & ControlChars.CrLf & ControlChars.CrLf & _
                                        "                    " & My.Resources.CubePlayerLocalization.Z00139_LOCAL_REPOSITORY_CREATE_ERROR & "." & ControlChars.CrLf & ControlChars.CrLf & _
                                        ex.Message
                            ' A creation failure is only reported to the user. RepositoryInfo
                            ' stays the new instance or the stale one, so the Exists check below
                            ' decides validity either way.
                            MessageBox.Show(MyAnswer, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                End If

                If RepositoryInfo.Exists Then

                    ' DisplayName is the last path segment. For example, "D:\Repo" gives
                    ' DisplayName "Repo" and DashBoardDirectory "D:\Repo\QueryDashBoards".
                    mvarDisplayName = RepositoryInfo.Name
                    mvarWorkspaceDirectory = mvarDisplayLocation & "\QueryWorkspaces"
                    mvarDashBoardDirectory = mvarDisplayLocation & "\QueryDashBoards"
                    mvarDynamicDocumentDirectory = mvarDisplayLocation & "\QueryDynamicDocuments"
                    mvarStaticReportDirectory = mvarDisplayLocation & "\QueryStaticReports"
                    mvarEditorsDirectory = mvarDisplayLocation & "\Editors"
                    mvarDesignersDirectory = mvarDisplayLocation & "\Designers"
                    mvarABCAnalysisDirectory = mvarDisplayLocation & "\ABCAnalysis"
                    mvarControlPanelDirectory = mvarDisplayLocation & "\ControlPanel"

                    ' Six subdirectories are created when absent: dashboards, dynamic documents,
                    ' static reports, designers, ABC analysis and control panel. The
                    ' QueryWorkspaces and Editors paths are computed but not created here.
                    RepositoryInfo = New System.IO.DirectoryInfo(mvarDashBoardDirectory)
                    If Not RepositoryInfo.Exists Then RepositoryInfo.Create()

                    RepositoryInfo = New System.IO.DirectoryInfo(mvarDynamicDocumentDirectory)
                    If Not RepositoryInfo.Exists Then RepositoryInfo.Create()

                    RepositoryInfo = New System.IO.DirectoryInfo(mvarStaticReportDirectory)
                    If Not RepositoryInfo.Exists Then RepositoryInfo.Create()

                    RepositoryInfo = New System.IO.DirectoryInfo(mvarDesignersDirectory)
                    If Not RepositoryInfo.Exists Then RepositoryInfo.Create()

                    RepositoryInfo = New System.IO.DirectoryInfo(mvarABCAnalysisDirectory)
                    If Not RepositoryInfo.Exists Then RepositoryInfo.Create()

                    RepositoryInfo = New System.IO.DirectoryInfo(mvarControlPanelDirectory)
                    If Not RepositoryInfo.Exists Then RepositoryInfo.Create()

                    ' Reached only after all six subdirectory checks succeed without throwing.
                    mvarIsValid = True

                End If

            Catch ex As Exception
                ' Any exception, for example from Create, clears IsValid. Paths assigned before
                ' the failure remain set.
                mvarIsValid = False
            End Try

        End Sub

        ''' <summary>
        ''' Depth-first, pre-order search that compares paths case-insensitively. It checks the
        ''' folder itself, then each child subtree in order, and stops at the first match.
        ''' </summary>
        Private Function RecursiveFindRepositoryFolderByPath(ByVal MyFolder As LocalRepositoryFolder, ByVal myPath As String) As LocalRepositoryFolder
            Dim MyChildFolder As LocalRepositoryFolder = Nothing
            Dim ChildFolderFound As LocalRepositoryFolder = Nothing

            If MyFolder.DisplayLocation.ToLower.Equals(myPath.ToLower) Then
                Return MyFolder
            End If

            For Each MyChildFolder In MyFolder.LocalRepositoryFolders
                ChildFolderFound = RecursiveFindRepositoryFolderByPath(MyChildFolder, myPath)
                If (Not ChildFolderFound Is Nothing) Then
                    Exit For
                End If
            Next

            ' After a full loop without a hit, this holds the last child's Nothing result. A
            ' folder with no children also returns Nothing.
            Return ChildFolderFound
        End Function

        ''' <summary>
        ''' Builds the root folder list when it is empty, in a fixed order: dashboard, dynamic
        ''' document, static report, designers, ABC analysis, control panel.
        ''' </summary>
        ReadOnly Property LocalRepositoryFolders() As LocalRepositoryFolders
            Get

                Dim MyDataFolder As LocalRepositoryFolder

                If mvarLocalRepositoryFolders Is Nothing Then
                    mvarLocalRepositoryFolders = New LocalRepositoryFolders()
                End If

                ' The list is rebuilt only while it is empty. If no folder is valid, every access
                ' tries again. If one folder is added before an exception, the partial list is
                ' kept on later calls.
                If mvarLocalRepositoryFolders.Count = 0 Then
                    Try

                        ' Each root folder is created with this repository as its owner. Folders
                        ' that report IsValid get a type and are marked non-deletable; invalid
                        ' ones are skipped.
                        MyDataFolder = New LocalRepositoryFolder(Me, mvarDashBoardDirectory)
                        If MyDataFolder.IsValid Then
                            MyDataFolder.FolderType = LocalRepositoryFileEnum.DashBoard
                            MyDataFolder.IsDeleteable = False
                            mvarLocalRepositoryFolders.Add(MyDataFolder)
                        End If

                        MyDataFolder = New LocalRepositoryFolder(Me, mvarDynamicDocumentDirectory)
                        If MyDataFolder.IsValid Then
                            MyDataFolder.FolderType = LocalRepositoryFileEnum.DynamicDocument
                            MyDataFolder.IsDeleteable = False
                            mvarLocalRepositoryFolders.Add(MyDataFolder)
                        End If

                        MyDataFolder = New LocalRepositoryFolder(Me, mvarStaticReportDirectory)
                        If MyDataFolder.IsValid Then
                            MyDataFolder.FolderType = LocalRepositoryFileEnum.StaticReport
                            MyDataFolder.IsDeleteable = False
                            mvarLocalRepositoryFolders.Add(MyDataFolder)
                        End If

                        MyDataFolder = New LocalRepositoryFolder(Me, mvarDesignersDirectory)
                        If MyDataFolder.IsValid Then
                            MyDataFolder.FolderType = LocalRepositoryFileEnum.Designers
                            MyDataFolder.IsDeleteable = False
                            mvarLocalRepositoryFolders.Add(MyDataFolder)
                        End If

                        MyDataFolder = New LocalRepositoryFolder(Me, mvarABCAnalysisDirectory)
                        If MyDataFolder.IsValid Then
                            MyDataFolder.FolderType = LocalRepositoryFileEnum.ABCAnalysis
                            MyDataFolder.IsDeleteable = False
                            mvarLocalRepositoryFolders.Add(MyDataFolder)
                        End If

                        MyDataFolder = New LocalRepositoryFolder(Me, mvarControlPanelDirectory)
                        If MyDataFolder.IsValid Then
                            MyDataFolder.FolderType = LocalRepositoryFileEnum.ControlPanel
                            MyDataFolder.IsDeleteable = False
                            mvarLocalRepositoryFolders.Add(MyDataFolder)
                        End If

                    Catch ex As Exception

                    End Try

                End If

                Return mvarLocalRepositoryFolders

            End Get
        End Property

        ReadOnly Property WorkspaceDirectory() As String
            Get
                Return mvarWorkspaceDirectory
            End Get
        End Property

        ReadOnly Property DashBoardDirectory() As String
            Get
                Return mvarDashBoardDirectory
            End Get
        End Property

        ReadOnly Property DynamicDocumentDirectory() As String
            Get
                Return mvarDynamicDocumentDirectory
            End Get
        End Property

        ReadOnly Property StaticReportDirectory() As String
            Get
                Return mvarStaticReportDirectory
            End Get
        End Property

        ReadOnly Property DesignersDirectory() As String
            Get
                Return mvarDesignersDirectory
            End Get
        End Property

        ReadOnly Property ABCAnalysisDirectory() As String
            Get
                Return mvarABCAnalysisDirectory
            End Get
        End Property

        ReadOnly Property ControlPanelDirectory() As String
            Get
                Return mvarControlPanelDirectory
            End Get
        End Property

        ReadOnly Property DisplayName() As String
            Get
                Return mvarDisplayName
            End Get
        End Property

        ReadOnly Property DisplayLocation() As String
            Get
                Return mvarDisplayLocation
            End Get
        End Property

        ReadOnly Property IsValid() As Boolean
            Get
                Return mvarIsValid
            End Get
        End Property

        ReadOnly Property ABCAnalysisClient() As GarroTix.BIAnalysis.ABC.ABCAnalysisClient
            Get
                If mvarABCAnalysisClient Is Nothing Then
                    Try
                        ' Any file left at this path is deleted before the client is constructed
                        ' with the same path.
                        If System.IO.File.Exists(mvarABCAnalysisDirectory & "\RegisteredABCAnalysis.spm-cfg") Then
                            System.IO.File.Delete(mvarABCAnalysisDirectory & "\RegisteredABCAnalysis.spm-cfg")
                        End If
                        ' Needs the main form's solution client to be available. If construction
                        ' throws, the field stays Nothing, this property returns Nothing, and the
                        ' next read tries again.
                        mvarABCAnalysisClient = New GarroTix.BIAnalysis.ABC.ABCAnalysisClient(FormMain.MainForm.SolutionClient.InteropAdomdServerClient, mvarABCAnalysisDirectory & "\RegisteredABCAnalysis.spm-cfg")
                    Catch ex As Exception

                    End Try
                End If

                Return mvarABCAnalysisClient

            End Get
        End Property

        ReadOnly Property ShortToolTip() As String
            Get
                ' Built once from DisplayLocation and cached. An empty string marks it as not yet
                ' built.
                If mvarShortToolTip = "" Then
                    mvarShortToolTip = "Location : " & Me.DisplayLocation
                End If

                Return mvarShortToolTip
            End Get
        End Property

        ''' <summary>
        ''' Searches each root folder tree in order and returns the first match, or Nothing.
        ''' </summary>
        Public Function FindRepositoryFolderByPath(ByVal path As String) As LocalRepositoryFolder
            ' Reading this property triggers the lazy folder build on first use, so a search can
            ' be the first thing that creates the folder objects.
            Dim rootRepositoryFolders = Me.LocalRepositoryFolders
            Dim foundRepositoryFolder As LocalRepositoryFolder = Nothing
            For Each rootRepositoryFolder As LocalRepositoryFolder In rootRepositoryFolders
                foundRepositoryFolder = RecursiveFindRepositoryFolderByPath(rootRepositoryFolder, path)
                If (Not foundRepositoryFolder Is Nothing) Then
                    Exit For
                End If
            Next
            Return foundRepositoryFolder
        End Function

    End Class

End Namespace
