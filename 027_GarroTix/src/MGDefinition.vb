' Keeps date formats for one cube, keyed by hierarchy name, and stores them as XML through
' XmlSerializer. MGDefinition identifies the cube by server, database and cube name and holds an
' ArrayList of MGEntry records. AddFormat and RemoveFormat keep at most one entry per key, and
' GetFormatEntry and GetDateFormat look entries up by hierarchy. Save and the three-argument Load
' build the same file name under the user's Documents folder, so a file written by one is found by
' the other.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Windows.Forms

Imports System.Collections

<XmlRoot("dateformats")> _
Public Class MGDefinition
   

    <XmlAttribute("server")> _
        Public Property Server() As String
    <XmlAttribute("database")> _
    Public Property Database() As String
    <XmlAttribute("cube")> _
    Public Property Cube() As String
    ''' <summary>
    ''' Declaring MGEntry as the item type lets XmlSerializer handle the untyped ArrayList, writing
    ''' each entry as a formatitems element.
    ''' </summary>
    <XmlArrayItem("formatitems", GetType(MGEntry))> _
        Public Property Formats() As ArrayList

    ''' <summary>
    ''' Formats starts empty so adds and lookups work on a new definition.
    ''' </summary>
    Public Sub New()
        Formats = New ArrayList
    End Sub

    Public Sub New(ByVal srv As String, ByVal db As String, ByVal cb As String)
        Formats = New ArrayList
        Server = srv
        Database = db
        Cube = cb
    End Sub

    ''' <summary>
    ''' If an entry's Key equals HUName, that entry is removed and the new one appended, so a
    ''' replaced entry moves to the end of the list; otherwise the new entry is simply added.
    ''' </summary>
    Public Sub AddFormat(ByVal HUName As String, ByVal LUName As String, ByVal DateFormat As String)
        Dim it As New MGEntry(HUName, LUName, DateFormat)
        Dim founded As Boolean = False

        For Each item As MGEntry In Formats
            If item.Key = it.Key Then
                item.MGfileName = it.MGfileName
                founded = True
                ' Exit For right after changing the list matters, because resuming a For Each over
                ' a modified ArrayList would throw InvalidOperationException.
                Formats.Remove(item)
                Formats.Add(it)
                Exit For
            End If
        Next

        If Not founded Then
            Formats.Add(it)
        End If
    End Sub

    ''' <summary>
    ''' Removes the first entry with the given key and tells the user the outcome in a message box,
    ''' whether or not a match was found.
    ''' </summary>
    Public Sub RemoveFormat(ByVal HUName As String)
        Dim founded As Boolean = False
        For Each item As MGEntry In Formats
            If item.Key = HUName Then
                founded = True
                Formats.Remove(item)
                MessageBox.Show("MG definition for measure " & HUName & " removed.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit For
            End If
        Next

        If Not founded Then
            MessageBox.Show("MG definition for measure " & HUName & " not found.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Only Hierarchy is compared with each entry's Key, and Level has no effect on the match.
    ''' Returns Nothing when no entry matches.
    ''' </summary>
    Public Function GetFormatEntry(ByVal Hierarchy As String, ByVal Level As String) As MGEntry
        Dim key As String = Hierarchy

        Dim res As MGEntry

        res = Nothing

        For Each item As MGEntry In Formats
            If item.Key = key Then
                res = item
                Exit For
            End If
        Next

        Return res

    End Function

    ''' <summary>
    ''' Returns the matching entry's MGfileName, or an empty string when GetFormatEntry finds
    ''' nothing.
    ''' </summary>
    Public Function GetDateFormat(ByVal Hierarchy As String, ByVal Level As String) As String
        Dim key As String = Hierarchy
        Dim formatEntry As MGEntry = GetFormatEntry(Hierarchy, Level)
        If formatEntry IsNot Nothing Then
            Return formatEntry.MGfileName
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Builds the file name from server, database and cube, turning backslashes in the server into
    ''' dots; for example, server "HOST\INST", database "Sales" and cube "Cube1" give
    ''' HOST.INST.Sales.Cube1.xml. An existing file is overwritten.
    ''' </summary>
    Public Sub Save(ByVal directory As String)
        Dim fileName As String

        Dim tmp As String = Server
        If tmp.Contains("\") Then
            tmp = tmp.Replace("\", ".")
        End If

        fileName = tmp & "." & Database & "." & Cube & ".xml"

        Dim filepath As String = directory & "\" & fileName

        Dim writer As XmlSerializer = New XmlSerializer(GetType(MGDefinition))
        Using file As TextWriter = New StreamWriter(filepath)
            writer.Serialize(file, Me)
        End Using

    End Sub

    ''' <summary>
    ''' Saves under Documents\GarroTix.CubePlayer\MMG, creating the folder first so the StreamWriter
    ''' does not fail on a missing directory.
    ''' </summary>
    Public Sub Save()
        Dim directory As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        directory &= "\GarroTix.CubePlayer\MMG"

        If Not System.IO.Directory.Exists(directory) Then
            System.IO.Directory.CreateDirectory(directory)
        End If

        Save(directory)
    End Sub

    Public Shared Function Load(ByVal filepath As String) As MGDefinition
        Dim mmg As MGDefinition
        Dim reader As XmlSerializer = New XmlSerializer(GetType(MGDefinition))
        Using file As TextReader = New StreamReader(filepath)
            mmg = CType(reader.Deserialize(file), MGDefinition)
        End Using

        Return mmg

    End Function

    ''' <summary>
    ''' Looks for the file that Save would write for the same server, database and cube. If the
    ''' folder is missing, it tries to create it, and it shows an error and returns Nothing when
    ''' that fails.
    ''' </summary>
    Public Shared Function Load(ByVal Server As String, ByVal Database As String, ByVal Cube As String) As MGDefinition
        Dim mmg As MGDefinition

        Dim directory As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        directory &= "\GarroTix.CubePlayer\MMG"
        If (Server.Contains("\")) Then
            Server = Server.Replace("\", ".")
        End If
        Dim filepath = ""

        If System.IO.Directory.Exists(directory) Then
            filepath = directory & "\" & Server & "." & Database & "." & Cube & ".xml"

        Else
            Try
                System.IO.Directory.CreateDirectory(directory)

            Catch ex As Exception

            End Try
            If System.IO.Directory.Exists(directory) Then
                filepath = directory & "\" & Server & "." & Database & "." & Cube & ".xml"

            Else
                MessageBox.Show("Can not create MMG folder.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End If
        End If


        ' Any read or deserialize failure, including a file that does not exist yet, shows an
        ' error box and returns Nothing instead of throwing.
        Try

            Dim reader As XmlSerializer = New XmlSerializer(GetType(MGDefinition))
            Using file As TextReader = New StreamReader(filepath)
                mmg = CType(reader.Deserialize(file), MGDefinition)
            End Using

            Return mmg

        Catch ex As Exception
            MessageBox.Show("Can not save MMG definition file.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Nothing
    End Function


End Class

Public Class MGEntry
    <XmlAttribute("hierarchy")> _
    Public Property MeasureUniqueName() As String
    <XmlAttribute("level")> _
    Public Property MGType() As String
    <XmlAttribute("dateformat")> _
    Public Property MGfileName() As String
    Public ReadOnly Property Key() As String
        Get
            Return Me.MeasureUniqueName
        End Get
    End Property

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to rebuild entries on load.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal hUniqueName As String, ByVal lUniqueName As String, ByVal dformat As String)
        MeasureUniqueName = hUniqueName
        MGType = lUniqueName
        MGfileName = dformat
    End Sub
End Class
