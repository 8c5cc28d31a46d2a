' Keeps the databases of one server as a list cached by name and loads missing ones on demand. The
' string indexer checks the cache first. For Essbase, Mondrian and TM1 servers it builds the
' Database straight from the requested name. For other servers it reads the catalogs schema rowset
' over the connection set by PostaviKonekciju, opening and storing a new connection when that
' fails. Item and IsCubeCahed lowercase the name before calling GetByName.
Imports System
Imports System.Data
Imports System.Collections.Generic
Imports Microsoft.AnalysisServices.AdomdClient
Imports AdomdInteropPlus = Microsoft.AnalysisServices

Public Class Databases
  Inherits List(Of Database)
  ''' <summary>
  ''' Owning server: it chooses the loading path in Item and supplies the fallback connection
  ''' string.
  ''' </summary>
  Private mvarServer As Server
  ''' <summary>
  ''' Connection reused for schema queries; Item replaces it with any connection it has to open.
  ''' </summary>
  Private Konekcija As AdomdConnection
  ''' <summary>
  ''' Returns the named cube only if its database is already in this list. It never loads a database
  ''' and returns Nothing otherwise.
  ''' </summary>
  Public Function IsCubeCahed(MyDatabaseName As String, MyCubeName As String) As Cube
    Dim mydatabase = GetByName(MyDatabaseName.ToLower)
    If Not mydatabase Is Nothing Then
      Return mydatabase.Cubes.GetByName(MyCubeName.ToLower)
    Else
      Return Nothing
    End If
  End Function
  Sub New(ByRef MyServer As Server)
    mvarServer = MyServer
  End Sub
  ''' <summary>
  ''' Appends only when no item has the same Name, compared exactly and case-sensitively; a
  ''' duplicate is dropped without notice.
  ''' </summary>
  Overloads Sub Add(ByVal MyCategory As Database)
    If CheckingExistingItem(MyCategory) = False Then
      Insert(Count, MyCategory)
    End If
  End Sub
  ''' <summary>
  ''' Returns the new index. For a duplicate name it returns IndexOf of the passed object, which
  ''' uses the item's equality rather than the name. With the flag False, duplicates are appended.
  ''' </summary>
  Overloads Function Add(ByVal MyCategory As Database, ByVal MyCheckUniqueName As Boolean) As Integer
    If MyCheckUniqueName Then
      If CheckingExistingItem(MyCategory) = False Then
        Insert(Count, MyCategory)
        Return Count - 1
      Else
        Return IndexOf(MyCategory)
      End If
    Else
      Insert(Count, MyCategory)
      Return Count - 1
    End If
  End Function
  ''' <summary>
  ''' Name.Equals is case-sensitive, so "Sales" and "sales" differ here even though GetByName treats
  ''' them as the same.
  ''' </summary>
  Function CheckingExistingItem(ByVal Key As String) As Boolean
    Dim i As Integer
    If Count <= 0 Then
      Return False
    Else
      For i = 0 To Count - 1
        If Item(i).Name.Equals(Key) Then
          Return True
        End If
      Next
    End If
    Return False
  End Function
  Private Function CheckingExistingItem(ByVal MyCategory As Database) As Boolean
    Dim i As Integer
    If Count <= 0 Then
      Return False
    Else
      For i = 0 To Count - 1
        If Item(i).Name.Equals(MyCategory.Name) Then
          Return True
        End If
      Next
    End If
    Return False
  End Function
  ''' <summary>
  ''' Compares each lowercased Name with the argument as given, so the argument must already be
  ''' lowercase: "sales" finds "Sales", but "Sales" finds nothing.
  ''' </summary>
  Public Function GetByName(ByVal databaseName As String) As Database
    For Each Database As Database In Me
      If Database.Name.ToLower = databaseName Then
        Return Database
      End If
    Next
    Return Nothing
  End Function
  Public Sub PostaviKonekciju(k As AdomdConnection)
    Konekcija = k
  End Sub
  Default Public Overloads ReadOnly Property Item(ByVal MyNetworkName As String) As Database
    Get
      Dim MyDataSet As DataSet
      Dim MyDatabase, MyFirstDatabase As Database
      Dim databaseRow As DataRow
      Dim MyDataTable As DataTable
      Dim MyDatabaseName As String
      Dim MyDatabaseGuid As Guid

      ' Lowercased once for the cache lookup and the catalog match; the Database built below keeps
      ' the requested or catalog casing.
      Dim NewNetworkName As String = MyNetworkName.ToLower
      MyFirstDatabase = Nothing
      Dim TmpDb = Me.GetByName(NewNetworkName)
      If Not TmpDb Is Nothing Then
        MyDatabase = TmpDb
      ElseIf mvarServer.IsEssbase = True Then
        ' Constructor failures are caught and give Nothing instead of an exception.
        Try
          MyFirstDatabase = New Database(mvarServer, MyNetworkName)
          Me.Add(MyFirstDatabase)
        Catch ex As Exception
          MyFirstDatabase = Nothing
        End Try
        MyDatabase = MyFirstDatabase

      ElseIf mvarServer.IsMondrian = True Then
        Try
          MyFirstDatabase = New Database(mvarServer, MyNetworkName)
          Me.Add(MyFirstDatabase)
        Catch ex As Exception
          MyFirstDatabase = Nothing
        End Try
        MyDatabase = MyFirstDatabase
      ElseIf mvarServer.IsTM1Cognos = True Then
        Try
          MyFirstDatabase = New Database(mvarServer, MyNetworkName)
          Me.Add(MyFirstDatabase)
        Catch ex As Exception
          MyFirstDatabase = Nothing
        End Try
        MyDatabase = MyFirstDatabase
      Else
        Try
          Dim AdomdConnStr As String = ""
          MyDatabaseGuid = AdomdSchemaGuid.Catalogs
          Try
            ' When the stored connection is open, its string is kept for reconnecting, with
            ' Server.PassWordstring appended if the string has no PWD part.
            If (Not Konekcija Is Nothing) AndAlso Konekcija.State = ConnectionState.Open Then
              If Not String.IsNullOrEmpty(Konekcija.ConnectionString) AndAlso Not Konekcija.ConnectionString.Contains("PWD") Then
                AdomdConnStr = Konekcija.ConnectionString + Server.PassWordstring
              Else
                AdomdConnStr = Konekcija.ConnectionString
              End If
            End If
          Catch ex As Exception

          End Try

          Try
            ' A missing or failing stored connection leaves MyDataSet as Nothing, which sends
            ' control to a new connection below.
            MyDataSet = Konekcija.GetSchemaDataSet(MyDatabaseGuid, Nothing, False)
          Catch ex As Exception

          End Try


          If MyDataSet Is Nothing Then
            Dim ServerName As String = mvarServer.NetworkName
            If mvarServer.ServerType = OlapServerType.ORACLE Then ServerName = mvarServer.OracleNetworkName
            ' With no open stored connection, the string the server connected with (its network
            ' name, user and password) is used, as Cubes does.
            If AdomdConnStr = "" Then AdomdConnStr = mvarServer.ConnectionString
            Dim k2 As New AdomdConnection(AdomdConnStr)
            k2.Open()
            ' If the query on the new connection fails, the connection is closed and the error
            ' rethrown to the outer handler, which passes it to Ostalo.E and returns Nothing.
            Try
              MyDataSet = k2.GetSchemaDataSet(MyDatabaseGuid, Nothing, False)
            Catch
              k2.Close()
              Throw
            End Try
            Try
              ' The working connection is stored so later lookups reuse it.
              PostaviKonekciju(k2)
            Catch ex As Exception
            End Try

          End If
          If MyDataSet Is Nothing Then
            GarroTix.Utility.Ostalo.E(New Exception("Can't get database schema."))
            Return Nothing
          End If

          ' The first column of the first table is read as the catalog name.
          MyDataTable = MyDataSet.Tables(0)


          For Each databaseRow In MyDataTable.Rows
            MyDatabaseName = databaseRow(0).ToString
            ' For either of these two special names every catalog is added (Add drops duplicate
            ' names) and the last one built is returned. For any other name only the first
            ' case-insensitive match is added; for example "adventureworks" matches the catalog
            ' "AdventureWorks". If nothing matches, the result is Nothing.
            If NewNetworkName = "daj_misve_baze_koje_imash_12345" Or NewNetworkName = "daj_misve_baze_koje_imash_123456_alinekocke" Then
              MyFirstDatabase = New Database(Me.Server, MyDatabaseName)
              Me.Add(MyFirstDatabase)

            Else
              If MyDatabaseName.ToLower = NewNetworkName Then
                MyFirstDatabase = New Database(Me.Server, MyDatabaseName)
                Me.Add(MyFirstDatabase)
                Exit For
              End If
            End If
          Next

          ' For the first special name, each database's Cubes indexer is called with a special
          ' cube name. The result is discarded, so only the effects of the lookup itself matter.
          If NewNetworkName = "daj_misve_baze_koje_imash_12345" Then
            For Each d As Database In Me
              Dim DiscardedCube As Cube = d.Cubes("daj_misve_kocke_koje_imash_12345")
            Next
          End If

        Catch ex As Exception
          GarroTix.Utility.Ostalo.E(ex)
          Return Nothing

        End Try
        MyDatabase = MyFirstDatabase
      End If

      Return MyDatabase
    End Get
  End Property
  Public ReadOnly Property ObjectType As ObjectTypeEnum
    Get
      Return ObjectTypeEnum.Databases
    End Get
  End Property
  Public ReadOnly Property ModuleName As String
    Get
      Return Me.GetType.Name
    End Get
  End Property
  Public ReadOnly Property Server As Server
    Get
      Return mvarServer
    End Get
  End Property
  ''' <summary>
  ''' Client is read through the server on each call.
  ''' </summary>
  Public ReadOnly Property Client As Client
    Get
      Return mvarServer.Client
    End Get
  End Property
End Class
