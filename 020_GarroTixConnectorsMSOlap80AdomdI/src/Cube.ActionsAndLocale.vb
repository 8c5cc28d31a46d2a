' Reads cube actions from the MDSCHEMA_ACTIONS schema rowset through the database's active
' connection and looks up the cube's locale. Three properties send positional restriction arrays
' (per dimension coordinate, per cell coordinate, or for the cube itself), while GetActions sends
' named restrictions and adapts the invocation code to the server type. All four copy the same row
' columns into new Action objects collected in an Actions list owned by this cube. They stop and
' return what they have when Database.ActiveConnection is Nothing, and they swallow exceptions.
' GetLocaleIdentifier instead lets errors reach the caller: it reads an XMLA property on
' MSOLAPServer_2000 servers and otherwise reads the cube's Language through Analysis Management
' Objects.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.MDFramework.Helper
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Utility
Imports GarroTix.Strings

Partial Public Class Cube
	Inherits BaseOlapElement
       Implements ILocalization

#Region "nav properties"
#Region "Actions"
       ''' <summary>
       ''' Runs one schema query per entry of MyMembers and appends all matches to a single
       ''' collection, so actions from different coordinates sit side by side in query order. An
       ''' empty MyMembers returns an empty collection without touching the connection.
       ''' </summary>
       Public ReadOnly Property ActionsByDimensionCoordinate(ByVal MyMembers As CPStrings) As Actions
           Get
               Dim myActions As DataTable
               Dim myRow As DataRow
               Dim myAddAction As Action
               Dim coordinate As String
               Dim result As New Actions(Me)
               For Each coordinate In MyMembers
                   ' The Try wraps one coordinate only, so a failing query or row conversion
                   ' abandons the rest of that coordinate but keeps earlier results and moves on
                   ' to the next coordinate.
                   Try
                       ' Positional restrictions follow the MDSCHEMA_ACTIONS order: catalog,
                       ' schema, cube, action name, action type, coordinate, coordinate type,
                       ' invocation. Nothing leaves that slot unrestricted. The enum values are
                       ' sent as their numbers; the invocation as the server's code, Interactive 1.
                       Dim res As String() = _
                           New String() {Database.Name, _
                                           Nothing, _
                                           Name, _
                                           Nothing, _
                                           Nothing, _
                                           coordinate, _
                                           CInt(ActionCoordinateTypeEnum.Dimension).ToString, _
                                           CInt(ActionInvocationType2000Enum.Interactive).ToString}
                       ' The check runs inside the loop, so a missing connection returns whatever
                       ' earlier coordinates already added, not necessarily an empty collection.
                       If Database.ActiveConnection Is Nothing Then
                           Return result
                       End If
                       ' Only the first table of the returned DataSet is read.
                       myActions = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, res).Tables(0)
                       ' Exit Try on an empty rowset jumps past the row loop to the next
                       ' coordinate; it does not end the outer loop.
                       If myActions Is Nothing OrElse myActions.Rows Is Nothing OrElse myActions.Rows.Count <= 0 Then Exit Try
                       For Each myRow In myActions.Rows
                           myAddAction = New Action(Me)
                           ' CoordinateName keeps the coordinate that was asked for, while
                           ' Coordinate below keeps what the server reports in the row.
                           myAddAction.CoordinateName = coordinate
                           ' Each column is copied only when not DBNull, so a null column leaves
                           ' the Action's own default for that field.
                           If Not IsDBNull(myRow("ACTION_NAME")) Then myAddAction.Name = CType(myRow("ACTION_NAME"), String)
                           If Not IsDBNull(myRow("ACTION_CAPTION")) Then myAddAction.Caption = CType(myRow("ACTION_CAPTION"), String)
                           If Not IsDBNull(myRow("DESCRIPTION")) Then myAddAction.Description = CType(myRow("DESCRIPTION"), String)
                           If Not IsDBNull(myRow("CONTENT")) Then myAddAction.Content = CType(myRow("CONTENT"), String)
                           ' The column is read as a String and then converted to the enum; text
                           ' that does not convert throws, which the Catch swallows, dropping this
                           ' row and all later rows for this coordinate.
                           If Not IsDBNull(myRow("COORDINATE_TYPE")) Then myAddAction.CoordinateType = CType(CType(myRow("COORDINATE_TYPE"), String), ActionCoordinateTypeEnum)
                           If Not IsDBNull(myRow("COORDINATE")) Then myAddAction.Coordinate = CType(myRow("COORDINATE"), String)
                           If Not IsDBNull(myRow("ACTION_TYPE")) Then myAddAction.Type = CType(CType(myRow("ACTION_TYPE"), String), ActionTypeEnum)
                           If Not IsDBNull(myRow("INVOCATION")) Then myAddAction.InvocationType = CType(CType(myRow("INVOCATION"), String), ActionInvocationTypeEnum)
                           If Not IsDBNull(myRow("APPLICATION")) Then myAddAction.ApplicationName = CType(myRow("APPLICATION"), String)
                           result.Add(myAddAction)
                       Next
                   Catch ex As Exception
                   End Try
               Next
               Return result
           End Get
       End Property
       ''' <summary>
       ''' Works like ActionsByDimensionCoordinate, one query per coordinate with per-coordinate
       ''' error swallowing, but with a different restriction array.
       ''' </summary>
       Public ReadOnly Property ActionsByCellCoordinate(ByVal MyMembers As CPStrings) As Actions
           Get
               Dim myActions As DataTable
               Dim myRow As DataRow
               Dim myAddAction As Action
               Dim coordinate As String
               Dim result As New Actions(Me)
               For Each coordinate In MyMembers
                   Try
                       ' Only seven restrictions are given and the coordinate type is passed as
                       ' the enum object itself rather than as a numeric string, so no invocation
                       ' value restricts this query.
                       Dim res As Object() = _
                           New Object() {Database.Name, _
                                           Nothing, _
                                           Name, _
                                           Nothing, _
                                           Nothing, _
                                           coordinate, _
                                           ActionCoordinateTypeEnum.Cell}
                       If Database.ActiveConnection Is Nothing Then
                           Return result
                       End If
                       myActions = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, res).Tables(0)
                       If myActions Is Nothing OrElse myActions.Rows Is Nothing OrElse myActions.Rows.Count <= 0 Then Exit Try
                       For Each myRow In myActions.Rows
                           myAddAction = New Action(Me)
                           myAddAction.CoordinateName = coordinate
                           If Not IsDBNull(myRow("ACTION_NAME")) Then myAddAction.Name = CType(myRow("ACTION_NAME"), String)
                           If Not IsDBNull(myRow("ACTION_CAPTION")) Then myAddAction.Caption = CType(myRow("ACTION_CAPTION"), String)
                           If Not IsDBNull(myRow("DESCRIPTION")) Then myAddAction.Description = CType(myRow("DESCRIPTION"), String)
                           If Not IsDBNull(myRow("CONTENT")) Then myAddAction.Content = CType(myRow("CONTENT"), String)
                           If Not IsDBNull(myRow("COORDINATE_TYPE")) Then myAddAction.CoordinateType = CType(CType(myRow("COORDINATE_TYPE"), String), ActionCoordinateTypeEnum)
                           If Not IsDBNull(myRow("COORDINATE")) Then myAddAction.Coordinate = CType(myRow("COORDINATE"), String)
                           If Not IsDBNull(myRow("ACTION_TYPE")) Then myAddAction.Type = CType(CType(myRow("ACTION_TYPE"), String), ActionTypeEnum)
                           If Not IsDBNull(myRow("INVOCATION")) Then myAddAction.InvocationType = CType(CType(myRow("INVOCATION"), String), ActionInvocationTypeEnum)
                           If Not IsDBNull(myRow("APPLICATION")) Then myAddAction.ApplicationName = CType(myRow("APPLICATION"), String)
                           result.Add(myAddAction)
                       Next
                   Catch ex As Exception
                   End Try
               Next
               Return result
           End Get
       End Property
       ''' <summary>
       ''' Runs a single query that uses the cube's own name as the coordinate; any failure ends the
       ''' whole property and returns the rows added before it.
       ''' </summary>
       Public ReadOnly Property ActionsByCubeCoordinate() As Actions
           Get
               Dim myActions As DataTable
               Dim myRow As DataRow
               Dim myAddAction As Action
               Dim result As New Actions(Me)
               Try
                   ' The coordinate-type and invocation slots carry the literal strings "1" and
                   ' "0", written directly rather than taken from an enum as the other two
                   ' properties do.
                   Dim res As String() = _
                    New String() {Database.Name, _
                                    Nothing, _
                                    Name, _
                                    Nothing, _
                                    Nothing, _
                                    Name, _
                                    1.ToString, _
                                    0.ToString}
                   If Database.ActiveConnection Is Nothing Then
                       Return result
                   End If
                   myActions = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, res).Tables(0)
                   If myActions Is Nothing OrElse myActions.Rows Is Nothing OrElse myActions.Rows.Count <= 0 Then Exit Try
                   For Each myRow In myActions.Rows
                       myAddAction = New Action(Me)
                       ' Every Action found here is labelled with the cube name as its coordinate
                       ' name.
                       myAddAction.CoordinateName = Name
                       If Not IsDBNull(myRow("ACTION_NAME")) Then myAddAction.Name = CType(myRow("ACTION_NAME"), String)
                       If Not IsDBNull(myRow("ACTION_CAPTION")) Then myAddAction.Caption = CType(myRow("ACTION_CAPTION"), String)
                       If Not IsDBNull(myRow("DESCRIPTION")) Then myAddAction.Description = CType(myRow("DESCRIPTION"), String)
                       If Not IsDBNull(myRow("CONTENT")) Then myAddAction.Content = CType(myRow("CONTENT"), String)
                       If Not IsDBNull(myRow("COORDINATE_TYPE")) Then myAddAction.CoordinateType = CType(CType(myRow("COORDINATE_TYPE"), String), ActionCoordinateTypeEnum)
                       If Not IsDBNull(myRow("COORDINATE")) Then myAddAction.Coordinate = CType(myRow("COORDINATE"), String)
                       If Not IsDBNull(myRow("ACTION_TYPE")) Then myAddAction.Type = CType(CType(myRow("ACTION_TYPE"), String), ActionTypeEnum)
                       If Not IsDBNull(myRow("INVOCATION")) Then myAddAction.InvocationType = CType(CType(myRow("INVOCATION"), String), ActionInvocationTypeEnum)
                       If Not IsDBNull(myRow("APPLICATION")) Then myAddAction.ApplicationName = CType(myRow("APPLICATION"), String)
                       result.Add(myAddAction)
                   Next
               Catch ex As Exception
               End Try
               Return result
           End Get
       End Property
       ''' <summary>
       ''' Unlike the properties, this queries the rowset by name with named restrictions and lets
       ''' the caller choose the coordinate type and invocation; the invocation defaults to
       ''' Interactive.
       ''' </summary>
       Public Function GetActions(ByVal MyCoordinate As String, ByVal MyCoordinateType As ActionCoordinateTypeEnum, Optional ByVal MyInvocationType As ActionInvocationTypeEnum = ActionInvocationTypeEnum.Interactive) As Actions
           ' myDataSet is replaced by the query result below, so the initial empty DataSet is
           ' never read.
           Dim myRestrictions As New AdomdRestrictionCollection
           Dim myDataSet As New DataSet
           Dim myActions As DataTable
           Dim myRow As DataRow
           Dim myAction As Action
           Dim result As New Actions(Me)
           Try
               myRestrictions.Add("CATALOG_NAME", Database.Name)
               myRestrictions.Add("SCHEMA_NAME", Nothing)
               myRestrictions.Add("CUBE_NAME", Name)
               myRestrictions.Add("ACTION_NAME", Nothing)
               myRestrictions.Add("ACTION_TYPE", Nothing)
               myRestrictions.Add("COORDINATE", MyCoordinate)
               ' Converting an enum to String in VB yields its numeric value, so the restriction
               ' carries a number such as "2" and not the member name.
               myRestrictions.Add("COORDINATE_TYPE", CType(MyCoordinateType, String))
               ' MSOLAPServer_2000 servers get a fixed code per invocation type. A value not
               ' matched by the Select Case adds no INVOCATION restriction, so that query is not
               ' filtered by invocation.
               If ServerType = OlapServerType.MSOLAPServer_2000 Then
                   Select Case MyInvocationType
                       Case ActionInvocationTypeEnum.Batch
                           myRestrictions.Add("INVOCATION", "4")
                       Case ActionInvocationTypeEnum.Interactive
                           myRestrictions.Add("INVOCATION", "2")
                       Case ActionInvocationTypeEnum.CubeOpen
                           myRestrictions.Add("INVOCATION", "1")
                   End Select
               Else
                   ' Other server types receive the enum's own numeric value as text.
                   myRestrictions.Add("INVOCATION", CType(MyInvocationType, String))
               End If
               ' The restrictions are built before this check, but nothing is sent when there is
               ' no connection, and an empty collection is returned.
               If Database.ActiveConnection Is Nothing Then
                   Return result
               End If
               myDataSet = Database.ActiveConnection.GetSchemaDataSet("MDSCHEMA_ACTIONS", myRestrictions)
               ' Each level is tested before indexing, so a DataSet with no tables yields an empty
               ' result instead of an exception.
               If Not myDataSet Is Nothing AndAlso Not myDataSet.Tables Is Nothing AndAlso myDataSet.Tables.Count > 0 Then
                   myActions = myDataSet.Tables(0)
                   If myActions Is Nothing OrElse myActions.Rows Is Nothing OrElse myActions.Rows.Count <= 0 Then Exit Try
                   For Each myRow In myActions.Rows
                       myAction = New Action(Me)
                       ' Coordinate is not copied from the row in this method; only CoordinateName
                       ' holds the coordinate, and it is the value the caller passed.
                       myAction.CoordinateName = MyCoordinate
                       If Not IsDBNull(myRow("ACTION_NAME")) Then myAction.Name = CType(myRow("ACTION_NAME"), String)
                       If Not IsDBNull(myRow("ACTION_CAPTION")) Then myAction.Caption = CType(myRow("ACTION_CAPTION"), String)
                       If Not IsDBNull(myRow("DESCRIPTION")) Then myAction.Description = CType(myRow("DESCRIPTION"), String)
                       If Not IsDBNull(myRow("CONTENT")) Then myAction.Content = CType(myRow("CONTENT"), String)
                       If Not IsDBNull(myRow("COORDINATE_TYPE")) Then myAction.CoordinateType = CType(CType(myRow("COORDINATE_TYPE"), String), ActionCoordinateTypeEnum)
                       ' Enum conversion failures here are swallowed by the outer Catch, which
                       ' ends the loop and returns the actions built from earlier rows.
                       If Not IsDBNull(myRow("ACTION_TYPE")) Then myAction.Type = CType(CType(myRow("ACTION_TYPE"), String), ActionTypeEnum)
                       If Not IsDBNull(myRow("INVOCATION")) Then myAction.InvocationType = CType(CType(myRow("INVOCATION"), String), ActionInvocationTypeEnum)
                       If Not IsDBNull(myRow("APPLICATION")) Then myAction.ApplicationName = CType(myRow("APPLICATION"), String)
                       result.Add(myAction)
                   Next
               End If
           Catch ex As Exception

           End Try
           Return result
       End Function
#End Region
#End Region

#Region "1.) Getters"
       '!-----------------------------------------------------------------------------------
       '  GetLocaleIdentifier
       ' 
       ' Get Locale ID
       '------------------------------------------------------------------------------------ 
       Public Function GetLocaleIdentifier() As Integer
           ' Neither branch catches exceptions, so a missing row, a failed connection or an
           ' unknown name reaches the caller.
           If Me.ServerType = OlapServerType.MSOLAPServer_2000 Then
               Dim myConnection As AdomdConnection = GetOlapConnection()
               ' The XML for Analysis properties rowset is restricted to the single property
               ' LocaleIdentifier.
               Dim myDataSet As DataSet = myConnection.GetSchemaDataSet(AdomdSchemaGuid.XmlaProperties, New Object() {"LocaleIdentifier"})
               ' Takes the Value column of the first row; an empty table makes this indexing
               ' throw.
               Return CType(myDataSet.Tables(0).Rows(0)("Value"), Integer)
           Else
               ' A new AMO Server object is connected to the server's network name on every call,
               ' so each call costs a fresh connection.
               Dim localeIDviaConnection As New Microsoft.AnalysisServices.Server
               localeIDviaConnection.Connect(Me.Database.Server.NetworkName)
               ' Databases and then cubes are matched by name with =, and the first cube whose
               ' name matches supplies its Language as the result.
               For Each db As Microsoft.AnalysisServices.Database In localeIDviaConnection.Databases
                   If db.Name = Me.Database.Name Then
                       For Each olapCube As Microsoft.AnalysisServices.Cube In db.Cubes
                           If olapCube.Name = Me.Name Then Return olapCube.Language
                       Next
                       ' The search stops at the first database whose name matches. If that
                       ' database has no cube of this name, the call throws here without looking
                       ' at any later database with the same name.
                       Throw New Exception("Unknown cube: " & Me.Name)
                   End If
               Next
               ' Reached only when no database on the server has a matching name.
               Throw New Exception("Unknown database: " & Me.Database.Name)
           End If
       End Function

#End Region

   End Class
