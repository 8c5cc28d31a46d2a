' Wraps a directory on disk as a dashboard folder and lists its subdirectories as child folders. A
' folder is valid only when it has a name and a location and that directory exists. A child's
' location is its parent's location plus a backslash and its own name, so a tree of these objects
' mirrors the directory tree. Each read of the child-folder list scans the disk again and adds any
' valid subdirectory whose name is not already in the collection.
Option Strict On
Option Explicit On 

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Connectors
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parsers.Solutions
Imports GarroTixAdomdServer2000
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

'''  QueryDashBoardFolder 
Public Class QueryDashBoardFolder
    Inherits BaseObject

    Private mvarClient As Client
    ''' <summary>
    ''' Stays Nothing for a root folder; the child constructor sets it to the folder the child was
    ''' found under.
    ''' </summary>
    Private mvarParent As QueryDashBoardFolder
    ''' <summary>
    ''' Set only by InitialiseDocument, so it stays Nothing for a folder built without a name or
    ''' location.
    ''' </summary>
    Private mvarFolder As IO.DirectoryInfo
    Private mvarQueryDashBoardFolders As QueryDashBoardFolders
    Private mvarQueryDashBoards As QueryDashBoards

    ''' <summary>
    ''' Sets no name or location and does not run InitialiseDocument; the other constructors call or
    ''' repeat it before validating.
    ''' </summary>
    Friend Sub New(ByRef MyClient As Client)
        MyBase.New()
        mvarObjectType = ObjectTypeEnum.QueryDashboardFolder
        mvarClient = MyClient
        mvarParent = Nothing
        mvarFolder = Nothing
        mvarQueryDashBoardFolders = New QueryDashBoardFolders(Me)
    End Sub

    Friend Sub New(ByRef MyClient As Client, ByVal MyName As String, ByVal MyLocation As String)
        Me.New(MyClient)
        mvarItemName = MyName
        mvarItemLocation = MyLocation
        InitialiseDocument()
    End Sub

    ''' <summary>
    ''' The location is built from the parent, e.g. parent location "C:\Dash" and name "Sales" give
    ''' "C:\Dash\Sales".
    ''' </summary>
    Public Sub New(ByRef MyQueryDashBoardFolder As QueryDashBoardFolder, ByVal MyName As String)
        MyBase.New()
        mvarClient = MyQueryDashBoardFolder.Client
        mvarObjectType = ObjectTypeEnum.QueryDashboardFolder
        mvarParent = MyQueryDashBoardFolder
        mvarQueryDashBoardFolders = New QueryDashBoardFolders(Me)
        mvarItemName = MyName
        mvarItemLocation = MyQueryDashBoardFolder.ItemLocation & "\" & MyName
        InitialiseDocument()
    End Sub

    ''' <summary>
    ''' The flag starts False and becomes True only after every check passes, so any early Return or
    ''' exception leaves the folder invalid.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            mvarIsValidDocument = False
            If mvarItemName = "" Then Return
            If mvarItemLocation = "" Then Return
            ' A malformed path makes the DirectoryInfo constructor throw, and the Catch leaves the
            ' folder invalid.
            mvarFolder = New DirectoryInfo(mvarItemLocation)
            If Not mvarFolder.Exists Then Return
            mvarIsValidDocument = True
        Catch ex As Exception
            'mvarErrorInfo is disabled for Initialisedocument() method
        End Try
    End Sub

    ''' <summary>
    ''' Scans the directory on every read; Add skips names already present, so repeated reads do not
    ''' duplicate entries, but an entry whose directory was since removed stays in the list.
    ''' </summary>
    Public ReadOnly Property QueryDashBoardFolders() As QueryDashBoardFolders
        Get
            If Not IsValidDocument Then Return mvarQueryDashBoardFolders
            Try
                For Each mvarItem As DirectoryInfo In mvarFolder.GetDirectories
                    ' Each child builds its own location from this folder's location and validates
                    ' itself; invalid children are dropped.
                    Dim mvarNewItem As New QueryDashBoardFolder(Me, mvarItem.Name)
                    If mvarNewItem.IsValidDocument Then mvarQueryDashBoardFolders.Add(mvarNewItem)
                Next
            Catch ex As Exception
                'mvarErrorInfo is disabled for querydashBoardfolders() method
            End Try
            Return mvarQueryDashBoardFolders
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            If mvarClient Is Nothing Then Return Nothing
            Return mvarClient
        End Get
    End Property

    Public ReadOnly Property QueryDashBoardFolder() As QueryDashBoardFolder
        Get
            If mvarParent Is Nothing Then Return Nothing
            Return mvarParent
        End Get
    End Property

    Public ReadOnly Property Folder() As DirectoryInfo
        Get
            Return mvarFolder
        End Get
    End Property

End Class

'''  QueryDashBoardFolders 
Public Class QueryDashBoardFolders
    Inherits BaseCollectionObject

    Private mvarQueryDashBoardFolder As QueryDashBoardFolder

    Public Sub New(ByRef MyQueryDashBoardFolder As QueryDashBoardFolder)
        MyBase.New()
        mvarQueryDashBoardFolder = MyQueryDashBoardFolder
    End Sub

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryDashboardFolders
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryDashBoardFolder
        Get
            ' An index outside the list makes the underlying list throw.
            Return CType(List(MyIndex), QueryDashBoardFolder)
        End Get
    End Property

    ''' <summary>
    ''' Linear search that returns the first folder whose ItemName matches, or Nothing when none
    ''' does.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryDashBoardFolder
        Get
            Dim mvarItem As QueryDashBoardFolder
            For Each mvarItem In List
                If mvarItem.ItemName = MyItemName Then Return mvarItem
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property QueryDashBoardFolder() As QueryDashBoardFolder
        Get
            Return mvarQueryDashBoardFolder
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarQueryDashBoardFolder.Client
        End Get
    End Property

    ''' <summary>
    ''' Adds only when no item has the same ItemName; otherwise returns the existing item's index,
    ''' e.g. with "A" and "B" stored, adding another "B" inserts nothing and returns 1.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryDashBoardFolder) As Integer
        If CheckingExistingItem(MyCategory.ItemName) = False Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return List.IndexOf(Item(MyCategory.ItemName))
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryDashBoardFolder)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As QueryDashBoardFolder)
        List.Remove(MyCategory)
    End Sub

    Public Function Contains(ByVal MyCategory As QueryDashBoardFolder) As Boolean
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' Compares with String.Equals, an ordinal, case-sensitive match, so "sales" and "Sales" count
    ''' as different folders.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim j As Integer
        Dim mvarTempItem As QueryDashBoardFolder

        If Count <= 0 Then Return False
        For j = 0 To Count - 1
            mvarTempItem = CType(Item(j), QueryDashBoardFolder)
            If mvarTempItem.ItemName.Equals(Key) Then Return True
        Next
        Return False
    End Function

End Class
