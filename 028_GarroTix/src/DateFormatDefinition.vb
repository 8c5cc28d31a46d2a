' Stores date display formats for one cube, keyed by hierarchy and level unique names, and
' persists them as XML. DateFormatEntry holds one hierarchy, level and format triple written as
' attributes, and its Key joins hierarchy and level with "|". DateFormatDefinition holds server,
' database and cube attributes plus an ArrayList of entries that AddFormat and the lookups scan
' linearly by Key. Save and the three-argument Load resolve the file inside a
' GarroTix.CubePlayer\DTF folder under My Documents and create that folder when it is missing,
' while the one-argument Load reads whatever path it is given.
Imports System.Collections
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Public Class DateFormatEntry
    Private m_HierarchyUniqueName As String
    Private m_LevelUniqueName As String
    Private m_DateFormat As String

    ''' <summary>
    ''' XmlSerializer requires a public parameterless constructor to deserialize entries.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(hUniqueName As String, lUniqueName As String, dformat As String)
        m_HierarchyUniqueName = hUniqueName
        m_LevelUniqueName = lUniqueName
        m_DateFormat = dformat
    End Sub

    <XmlAttribute("hierarchy")>
    Public Property HierarchyUniqueName() As String
        Get
            Return m_HierarchyUniqueName
        End Get
        Set(ByVal Value As String)
            m_HierarchyUniqueName = Value
        End Set
    End Property

    <XmlAttribute("level")>
    Public Property LevelUniqueName() As String
        Get
            Return m_LevelUniqueName
        End Get
        Set(ByVal Value As String)
            m_LevelUniqueName = Value
        End Set
    End Property

    <XmlAttribute("dateformat")>
    Public Property DateFormat() As String
        Get
            Return m_DateFormat
        End Get
        Set(ByVal Value As String)
            m_DateFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, so XmlSerializer does not write it; hierarchy "[Date].[Cal]" and level
    ''' "[Date].[Cal].[Month]" give "[Date].[Cal]|[Date].[Cal].[Month]".
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            Return m_HierarchyUniqueName + "|" + m_LevelUniqueName
        End Get
    End Property

End Class

<XmlRootAttribute("dateformats")>
Public Class DateFormatDefinition
    Private m_server As String
    Private m_database As String
    Private m_cube As String
    ''' <summary>
    ''' Created up front so AddFormat works on a new instance; deserialization replaces it through
    ''' the Formats setter.
    ''' </summary>
    Private m_formats As ArrayList = New ArrayList

    Public Sub New()
    End Sub

    Public Sub New(ByVal srv As String, ByVal db As String, ByVal cb As String)
        m_server = srv
        m_database = db
        m_cube = cb
    End Sub

#Region " XML Serialization "
    <XmlAttribute("server")>
    Public Property Server() As String
        Get
            Return m_server
        End Get
        Set(ByVal Value As String)
            m_server = Value
        End Set
    End Property

    <XmlAttribute("database")>
    Public Property Database() As String
        Get
            Return m_database
        End Get
        Set(ByVal Value As String)
            m_database = Value
        End Set
    End Property

    <XmlAttribute("cube")>
    Public Property Cube() As String
        Get
            Return m_cube
        End Get
        Set(ByVal Value As String)
            m_cube = Value
        End Set
    End Property

    ''' <summary>
    ''' ArrayList is untyped, so this attribute tells the serializer to write and read each item as
    ''' a &lt;formatitems&gt; DateFormatEntry element.
    ''' </summary>
    <XmlArrayItemAttribute("formatitems", GetType(DateFormatEntry))>
    Public Property Formats() As ArrayList
        Get
            Return m_formats
        End Get
        Set(ByVal Value As ArrayList)
            m_formats = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Works as an upsert: when an entry with the same key exists, only its DateFormat is
    ''' overwritten in place; otherwise the new entry is appended, so adding the same hierarchy and
    ''' level twice leaves one entry holding the second format.
    ''' </summary>
    Public Sub AddFormat(ByVal HUName As String, ByVal LUName As String, ByVal DateFormat As String)
        Dim df As DateFormatEntry = New DateFormatEntry(HUName, LUName, DateFormat)
        Dim found As Boolean = False
        Dim dfe As DateFormatEntry
        For Each dfe In m_formats
            If (dfe.Key = df.Key) Then
                dfe.DateFormat = df.DateFormat
                found = True
                Exit For
            End If
        Next
        If (Not found) Then
            m_formats.Add(df)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first entry whose key matches, or Nothing when none does.
    ''' </summary>
    Public Function GetFormatEntry(ByVal Hierarchy As String, ByVal Level As String) As DateFormatEntry
        Dim res As DateFormatEntry = Nothing
        Dim key As String = Hierarchy + "|" + Level
        Dim dfe As DateFormatEntry
        For Each dfe In m_formats
            If (dfe.Key = key) Then
                res = dfe
                Exit For
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Returns an empty string when no entry exists, the same result as an entry stored with an
    ''' empty format.
    ''' </summary>
    Public Function GetDateFormat(ByVal Hierarchy As String, ByVal Level As String) As String
        Dim key As String = Hierarchy + "|" + Level
        Dim df As DateFormatEntry = Me.GetFormatEntry(Hierarchy, Level)
        If (df IsNot Nothing) Then
            Return df.DateFormat
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The file name is Server.Database.Cube.xml, e.g. "srv.Sales.Orders.xml", with a "\" in
    ''' Server written as "." as the designer does. Save and Load(Server, Database, Cube) both use it.
    ''' </summary>
    Private Shared Function FileName(ByVal Server As String, ByVal Database As String, ByVal Cube As String) As String
        Return Server.Replace("\", ".") & "." & Database & "." & Cube & ".xml"
    End Function

    ''' <summary>
    ''' The directory must already exist; StreamWriter replaces any file of the same name.
    ''' </summary>
    Public Sub Save(ByVal directory As String)
        Dim fname As String = FileName(Me.Server, Me.Database, Me.Cube)
        Dim fpath As String = directory + "\" + fname
        Dim xmlSerial As XmlSerializer = New XmlSerializer(GetType(DateFormatDefinition))
        Dim tr As TextWriter = New StreamWriter(fpath)
        xmlSerial.Serialize(tr, Me)
        tr.Close()
    End Sub

    ''' <summary>
    ''' Creates the DTF folder when needed, then writes through Save(directory) using the file name
    ''' built from Server, Database and Cube.
    ''' </summary>
    Public Sub Save()
        ' Get process no elevation path...
        Dim appDir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        appDir = appDir + "\GarroTix.CubePlayer\DTF"

        If (Not System.IO.Directory.Exists(appDir)) Then
            System.IO.Directory.CreateDirectory(appDir)
        End If

        Me.Save(appDir)
    End Sub

    ''' <summary>
    ''' Has no catch, so a missing file or malformed XML raises an exception to the caller; Using
    ''' closes the reader even though Return is inside it.
    ''' </summary>
    Public Shared Function Load(ByVal filepath As String) As DateFormatDefinition
        Dim xmlSerial As XmlSerializer = New XmlSerializer(GetType(DateFormatDefinition))
        Using tr As TextReader = New StreamReader(filepath)
            Return CType(xmlSerial.Deserialize(tr), DateFormatDefinition)
        End Using
    End Function

    ''' <summary>
    ''' Reports failures to the user in a message box and returns Nothing, both when the folder
    ''' cannot be created and when the file cannot be opened or deserialized.
    ''' </summary>
    Public Shared Function Load(ByVal Server As String, ByVal Database As String, ByVal Cube As String) As DateFormatDefinition

        Dim appDir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        appDir = appDir + "\GarroTix.CubePlayer\DTF"

        Dim errorInfo As String = ""

        If (System.IO.Directory.Exists(appDir)) Then
            ' From here on appDir holds the full file path, not the folder.
            appDir = appDir & "\" & FileName(Server, Database, Cube)
        Else
            Try
                System.IO.Directory.CreateDirectory(appDir)
            Catch ex As Exception
                ' The exception text is kept only so the message box below can show it.
                errorInfo = ex.Message.ToUpper
                Exit Try
            End Try

            ' Existence is checked again rather than trusting the catch, so the path is built only
            ' when the folder is really there.
            If (System.IO.Directory.Exists(appDir)) Then
                appDir = appDir & "\" & FileName(Server, Database, Cube)
                ' Create was ok,
            Else
                MessageBox.Show("Can not create DTF folder > Load." & vbCrLf & vbCrLf & errorInfo.ToString, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Return Nothing
            End If
        End If

        ' Directory is ok here...
        Try
            Dim xmlSerial As XmlSerializer = New XmlSerializer(GetType(DateFormatDefinition))
            ' A missing file makes StreamReader throw, which lands in the catch below.
            Using tr As TextReader = New StreamReader(appDir)
                Return CType(xmlSerial.Deserialize(tr), DateFormatDefinition)
            End Using
        Catch ex As Exception
            MessageBox.Show("Can not save DTF definition file > Load & Save." & vbCrLf & vbCrLf & "Fpath > " & appDir & vbCrLf & vbCrLf & ex.Message.ToString, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Exit Try
        End Try
        ' Reached only when the catch ran, since the successful read returns from inside the Using
        ' block.
        Return Nothing

    End Function

End Class
