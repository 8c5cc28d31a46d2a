Imports System.IO

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' A CubePlayer document file opened from disk (a query, dashboard or report file). The item
''' name is the root element's name attribute (the file name without extension when it has
''' none); server, database and cube come from the Server, Database and Cube elements' name
''' attributes, as a query file holds them.
''' </summary>
Public Class CPExistingFile

    Private ReadOnly mvarFileInfo As FileInfo
    Private mvarIsValid As Boolean
    Private mvarItemName As String = ""
    Private mvarServerName As String = ""
    Private mvarDatabaseName As String = ""
    Private mvarCubeName As String = ""

    Public Sub New(ByVal MyFileName As String)
        Me.New(New FileInfo(MyFileName))
    End Sub

    Public Sub New(ByVal MyFileInfo As FileInfo)
        mvarFileInfo = MyFileInfo
        mvarItemName = Path.GetFileNameWithoutExtension(MyFileInfo.Name)
        Try
            If Not MyFileInfo.Exists Then Exit Sub
            Dim document As New Xml.XmlDocument
            document.Load(MyFileInfo.FullName)
            Dim root As Xml.XmlElement = document.DocumentElement
            If root.GetAttribute("name") <> "" Then mvarItemName = root.GetAttribute("name")
            mvarServerName = ChildName(root, "Server")
            mvarDatabaseName = ChildName(root, "Database")
            mvarCubeName = ChildName(root, "Cube")
            mvarIsValid = True
        Catch ex As Exception
            mvarIsValid = False
        End Try
    End Sub

    Private Shared Function ChildName(ByVal MyRoot As Xml.XmlElement, ByVal MyElementName As String) As String
        Dim element As Xml.XmlElement = TryCast(MyRoot.SelectSingleNode(MyElementName), Xml.XmlElement)
        If element Is Nothing Then Return ""
        Return element.GetAttribute("name")
    End Function

    ''' <summary>Where the file comes from, as the tooltip names it.</summary>
    Protected Overridable ReadOnly Property SourceName() As String
        Get
            Return "File"
        End Get
    End Property

    Public ReadOnly Property FileInfo() As FileInfo
        Get
            Return mvarFileInfo
        End Get
    End Property

    Public ReadOnly Property ItemFile() As String
        Get
            Return mvarFileInfo.FullName
        End Get
    End Property

    Public ReadOnly Property ItemName() As String
        Get
            Return mvarItemName
        End Get
    End Property

    Public ReadOnly Property ServerName() As String
        Get
            Return mvarServerName
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String
        Get
            Return mvarDatabaseName
        End Get
    End Property

    Public ReadOnly Property CubeName() As String
        Get
            Return mvarCubeName
        End Get
    End Property

    ''' <summary>True when the file exists and is a readable XML document.</summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return mvarIsValid AndAlso File.Exists(mvarFileInfo.FullName)
        End Get
    End Property

    Public ReadOnly Property ShortToolTip() As String
        Get
            Dim tip As String = "Name       : " & ItemName & vbNewLine & "Source     : " & SourceName & vbNewLine & "Location   : " & ItemFile
            If mvarCubeName <> "" Then tip &= vbNewLine & "Cube       : " & mvarServerName & " / " & mvarDatabaseName & " / " & mvarCubeName
            Return tip
        End Get
    End Property

End Class

End Namespace
