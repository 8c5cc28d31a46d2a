' Holds the registration details of one cube connection: display name, domain, server, instance,
' database, cube, credentials and data source text. These details are tied to a Client that
' resolves the live server and cube. The Cube property loads the cube lazily through the Client
' and caches it, and ChangeSettings drops that cache when the server, database or cube name
' changes, so the next read reloads it. Connection checks go to the Client by server, database and
' cube name. SelectedLanguage chooses a CultureInfo, which ShortTooltip hands to the localized
' resources before it builds a multi-line description of the connection.
Imports GarroTix.Orion.Common
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Utility

Public Class Connection
    Inherits BaseObject
    Implements ILocalization

    '*** Object Globals ******************************************
    Private mvarDisplayName As String       'local copy
    Private mvarDomainName As String        'local copy
    Private mvarServerName As String        'local copy
    Private mvarInstanceName As String        'local copy
    Private mvarDatabaseName As String      'local copy
    Private mvarCubeName As String           'local copy
    Private mvarRegistrationDate As Date    'local copy
    Private mvarUserName As String            'local copy
    Private mvarPassword As String            'local copy

    ''' <summary>
    ''' Client is the lookup source for servers and cubes. When it is Nothing, Cube returns Nothing
    ''' and IsCubeConnected returns False.
    ''' </summary>
    Private mvarClient As Client            'local copy
    ''' <summary>
    ''' Cached cube: filled on the first Cube read that gets a result, and reset by ChangeSettings.
    ''' </summary>
    Private mvarCube As Cube                'local copy
    Private mvarDataSourceInfo As String = ""

    ''' <summary>
    ''' Cleared and then copied from Client.canceldByUser on each cube load in Cube, so after Cube
    ''' returns Nothing a caller can check whether that load was cancelled.
    ''' </summary>
    Public canceldByUser As Boolean = False

    ''' <summary>
    ''' Starts as English while mvarCulture starts as Nothing. The setter only builds a culture when
    ''' the language actually changes.
    ''' </summary>
    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.English

    ''' <summary>
    ''' CultureInfo for resource localization
    ''' </summary>
    Private mvarCulture As Globalization.CultureInfo


#Region " Class Initialization "

    ''' <summary>
    ''' The literal instance name "(default)" is stored as an empty string, so InstanceName is empty
    ''' for a default instance. All other arguments, including empty user name, password and data
    ''' source info, are stored as given.
    ''' </summary>
    Public Sub New(ByRef MyClient As Client, _
                   ByVal MyDisplayName As String, _
                   ByVal MyDomainName As String, _
                   ByVal MyNetworkName As String, _
                   ByVal MyInstanceName As String, _
                   ByVal MyDatabaseName As String, _
                   ByVal MyCubeName As String, _
                   ByVal MyRegistrationDate As Date, _
                   Optional ByVal MyUserName As String = "", _
                   Optional ByVal MyPassword As String = "", _
                   Optional ByVal MyDataSourceInfo As String = "")

        Me.mvarClient = MyClient
        Me.mvarDisplayName = MyDisplayName
        Me.mvarDomainName = MyDomainName
        Me.mvarServerName = MyNetworkName

        If MyInstanceName = "(default)" Then
            Me.mvarInstanceName = ""
        Else
            Me.mvarInstanceName = MyInstanceName
        End If
        Me.mvarDatabaseName = MyDatabaseName
        Me.mvarCubeName = MyCubeName
        Me.mvarRegistrationDate = MyRegistrationDate
        Me.mvarUserName = MyUserName
        Me.mvarPassword = MyPassword
        Me.mvarDataSourceInfo = MyDataSourceInfo
    End Sub

#End Region

#Region " Object Properties "


    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Connection
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            UserName = mvarUserName
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Password = mvarPassword
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Client = mvarClient
        End Get
    End Property

    Public Property DisplayName() As String
        Get
            DisplayName = mvarDisplayName
        End Get
        Set(ByVal Value As String)
            mvarDisplayName = Value
        End Set
    End Property

    Public ReadOnly Property DomainName() As String
        Get
            DomainName = mvarDomainName
        End Get

    End Property

    Public ReadOnly Property InstanceName() As String
        Get
            InstanceName = mvarInstanceName
        End Get
    End Property

    ''' <summary>
    ''' Both tests ignore case. The result is True when the server name starts with "ORACLE:" or
    ''' contains "M4OXmlaWebService" anywhere, e.g. "oracle:Data Source=x" gives True. A Nothing
    ''' server name makes ToUpper throw.
    ''' </summary>
    Public ReadOnly Property IsOracle() As Boolean
        Get
            Dim myresult As Boolean

            myresult = mvarServerName.ToUpper.StartsWith("ORACLE:")
            If myresult = True Then Return True

            myresult = mvarServerName.ToUpper.Contains("M4OXmlaWebService".ToUpper)
            If myresult = True Then Return True

            Return False
        End Get
    End Property

    Public Property ServerName() As String
        Get
            Dim myresult As String

            myresult = mvarServerName
            If mvarServerName.ToUpper.StartsWith("ORACLE:") Then
                Return myresult
            Else
                Return mvarServerName
            End If
        End Get
        Set(ByVal Value As String)
            ' Unlike ChangeSettings, this setter leaves the cached cube in place; the same holds
            ' for the DatabaseName and CubeName setters.
            mvarServerName = Value
        End Set
    End Property

    Public Property DataSourceInfo() As String
        Get
            DataSourceInfo = mvarDataSourceInfo
        End Get
        Set(ByVal Value As String)
            mvarDataSourceInfo = Value
        End Set
    End Property

    Public Property DatabaseName() As String
        Get
            DatabaseName = mvarDatabaseName
        End Get
        Set(ByVal Value As String)
            mvarDatabaseName = Value
        End Set
    End Property

    Public Property CubeName() As String
        Get
            CubeName = mvarCubeName
        End Get
        Set(ByVal Value As String)
            mvarCubeName = Value
        End Set
    End Property

    Public ReadOnly Property RegistrationDate() As Date
        Get
            RegistrationDate = mvarRegistrationDate
        End Get
    End Property

    ''' <summary>
    ''' Asks the Client for the server matching this server, database and cube. The connection
    ''' counts as connected only when that server exists and its IsCubeCashed gives a non-Nothing
    ''' value for this database and cube.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            Dim Myserver As Server
            Dim myresult As Boolean = True

            If myresult Then
                Myserver = Client.Server(Me.ServerName, Me.DatabaseName, Me.CubeName)
            Else
                Myserver = Client.Server(Me.ServerName)
            End If
            If Myserver Is Nothing Then Return False

            If Myserver.IsCubeCashed(Me.DatabaseName, Me.CubeName) Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property IsCubeConnected() As Boolean
        Get
            If Me.Client Is Nothing Then Return False

            ' Delegates to the Client with the three names; the Nothing check above makes a
            ' missing Client report False instead of throwing.
            Return Me.Client.IsCubeConnected(Me.ServerName, Me.DatabaseName, Me.CubeName)
        End Get
    End Property

    ''' <summary>
    ''' A cached cube is returned at once. Otherwise the Client loads it, receiving this connection
    ''' and True, and the result is cached. A Nothing result is not cached, so every later read
    ''' tries the load again.
    ''' </summary>
    Public ReadOnly Property Cube() As Cube
        Get
            If (Not mvarCube Is Nothing) Then
                Return mvarCube
            Else
                If Not Me.Client Is Nothing Then
                    Dim myError As VirtualErrorInfoBase = Nothing
                    canceldByUser = False
                    mvarCube = Me.Client.Cube(Me.ServerName, Me.DatabaseName, Me.CubeName, myError, True, Me)
                    canceldByUser = Me.Client.canceldByUser
                End If

                If (Not mvarCube Is Nothing) Then
                    Return mvarCube
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

#End Region

#Region "Localization"

    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
    End Sub

    ''' <summary>
    ''' Gets Or sets SelectedLanguage
    ''' </summary>
    ''' <value>_SelectedLanguage</value>
    Public Property SelectedLanguage() As LanguageEnum

        Get
            Return Me.mvarSelectedLanguage
        End Get

        Set(ByVal value As LanguageEnum)

            ' Assigning the current language does nothing, so the existing culture is kept, or
            ' stays Nothing if none was ever built.
            If mvarSelectedLanguage <> value Then
                mvarSelectedLanguage = value
                If mvarCulture Is Nothing Then
                    mvarCulture = Application.CurrentCulture
                    mvarCulture = New Globalization.CultureInfo("")
                End If

                ' English maps to the invariant culture (empty name). A language not listed here
                ' keeps the earlier culture, which on a first change is the invariant culture set
                ' just above.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.English
                        mvarCulture = New Globalization.CultureInfo("")
                    Case LanguageEnum.Croatian
                        mvarCulture = New Globalization.CultureInfo("hr-HR")
                    Case LanguageEnum.French
                        mvarCulture = New Globalization.CultureInfo("fr-FR")
                    Case LanguageEnum.German
                        mvarCulture = New Globalization.CultureInfo("de-DE")
                    Case LanguageEnum.Spanish
                        mvarCulture = New Globalization.CultureInfo("es-ES")
                End Select

            End If

        End Set
    End Property

#End Region

    Public Overrides ReadOnly Property ShortTooltip As String
        Get
            ' Reads SelectedLanguage by reflection from the open form named FormMain. If it
            ' differs, this connection adopts it and points the shared resource class at its
            ' culture. Any failure, such as FormMain not being open, is ignored and the current
            ' language stays.
            Try
                Dim myFormMain As System.Windows.Forms.Form = Application.OpenForms("FormMain")
                Dim fieldInfo As System.Reflection.PropertyInfo = myFormMain.GetType.GetProperty("SelectedLanguage")
                Dim myObj As Object = fieldInfo.GetValue(myFormMain, Nothing)

                Dim mylanguage As LanguageEnum = CType(myObj, LanguageEnum)
                If mylanguage <> Me.SelectedLanguage Then
                    Me.SelectedLanguage = mylanguage
                    My.Resources.CubePlayerLocalization.Culture = Me.mvarCulture
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception
            End Try


            Dim myServerName As String = mvarServerName
            ' The tooltip is rebuilt from scratch on every read, beginning with a blank line.
            mvarShortTooltip = vbCrLf

            ' This prefix test is case-sensitive. For Oracle, "ORACLE:" and "DATA SOURCE=" are
            ' removed ignoring case, so "ORACLE:Data Source=orcl" is shown as "orcl".
            If Not Me.ServerName.StartsWith("ORACLE") Then
                mvarShortTooltip += " Microsoft" & vbCrLf
            Else
                mvarShortTooltip += " Oracle" & vbCrLf
                myServerName = Replace(myServerName, "ORACLE:", "", 1, -1, CompareMethod.Text)
                myServerName = Replace(myServerName, "DATA SOURCE=", "", 1, -1, CompareMethod.Text)
            End If

            mvarShortTooltip += "----------------------------" + vbCrLf
            mvarShortTooltip += " " + My.Resources.CubePlayerLocalization.Z00001_NAME + ": " + DisplayName + vbCrLf
            mvarShortTooltip += " " + My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME + ": " + myServerName + vbCrLf
            mvarShortTooltip += " " + My.Resources.CubePlayerLocalization.Z00001_DATABASE_NAME + ": " + mvarDatabaseName + vbCrLf
            mvarShortTooltip += " " + My.Resources.CubePlayerLocalization.Z00001_CUBE_NAME + ": " + mvarCubeName + vbCrLf
            ' The separator and user line appear only when a user name was stored; the password is
            ' never shown.
            If UserName <> "" Then
                mvarShortTooltip += "----------------------------" + vbCrLf
                mvarShortTooltip += My.Resources.CubePlayerLocalization.Z00004_USERNAME + ": " + UserName
            End If
            mvarShortTooltip += vbCrLf
            Return mvarShortTooltip
        End Get
    End Property

    Friend Sub ChangeSettings(Optional ByVal DisplayName As String = "", Optional ByVal ServerName As String = "", Optional ByVal DatabaseName As String = "", Optional ByVal CubeName As String = "")

        ' An empty or Nothing argument leaves its field unchanged, so this method cannot clear
        ' a value. A new server, database or cube name drops the cached cube; the instance,
        ' user name and password are not touched.
        If Not String.IsNullOrEmpty(DisplayName) Then
            Me.mvarDisplayName = DisplayName
        End If

        If Not String.IsNullOrEmpty(ServerName) Then
            ' Passing the name already stored keeps the cached cube; only a different name clears
            ' it.
            If ServerName <> Me.mvarServerName Then Me.mvarCube = Nothing
            Me.mvarServerName = ServerName
        End If

        If Not String.IsNullOrEmpty(DatabaseName) Then
            If DatabaseName <> Me.mvarDatabaseName Then Me.mvarCube = Nothing
            Me.mvarDatabaseName = DatabaseName
        End If

        If Not String.IsNullOrEmpty(CubeName) Then
            If CubeName <> Me.mvarCubeName Then Me.mvarCube = Nothing
            Me.mvarCubeName = CubeName
        End If

    End Sub

End Class
