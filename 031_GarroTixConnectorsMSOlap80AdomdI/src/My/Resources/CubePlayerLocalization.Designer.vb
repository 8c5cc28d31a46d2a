Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class CubePlayerLocalization

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CubePlayerLocalization", GetType(CubePlayerLocalization).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Field Info.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_CAPTION() As String
            Get
                Return ResourceManager.GetString("Z00001_CAPTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Connected.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_CONECTED() As String
            Get
                Return ResourceManager.GetString("Z00001_CONECTED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cube Name.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_CUBE_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_CUBE_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Database Name.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_DATABASE_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_DATABASE_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Description.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("Z00001_DESCRIPTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dimension.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z00001_DIMENSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dimensions Count.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_DIMENSIONS_COUNT() As String
            Get
                Return ResourceManager.GetString("Z00001_DIMENSIONS_COUNT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Expression.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_EXPRESSION() As String
            Get
                Return ResourceManager.GetString("Z00001_EXPRESSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Folder.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_FOLDER() As String
            Get
                Return ResourceManager.GetString("Z00001_FOLDER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Group.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_GROUP() As String
            Get
                Return ResourceManager.GetString("Z00001_GROUP", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Hierarchies Count.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_HIERARCHIES_COUNT() As String
            Get
                Return ResourceManager.GetString("Z00001_HIERARCHIES_COUNT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z00001_HIERARCHY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Level.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z00001_LEVEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measure.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z00001_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measure Group.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_MEASURE_GROUP() As String
            Get
                Return ResourceManager.GetString("Z00001_MEASURE_GROUP", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Member.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z00001_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Members.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_MEMBERS() As String
            Get
                Return ResourceManager.GetString("Z00001_MEMBERS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Name.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Named Set.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_NAMED_SET() As String
            Get
                Return ResourceManager.GetString("Z00001_NAMED_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not Connected.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_NOT_CONNECTED() As String
            Get
                Return ResourceManager.GetString("Z00001_NOT_CONNECTED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Origin.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_ORIGIN() As String
            Get
                Return ResourceManager.GetString("Z00001_ORIGIN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parent.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_PARENT() As String
            Get
                Return ResourceManager.GetString("Z00001_PARENT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Provider Version.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_PROVIDER_VERSION() As String
            Get
                Return ResourceManager.GetString("Z00001_PROVIDER_VERSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Scope.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_SCOPE() As String
            Get
                Return ResourceManager.GetString("Z00001_SCOPE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Server Name.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_SERVER_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_SERVER_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Server Version.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_SERVER_VERSION() As String
            Get
                Return ResourceManager.GetString("Z00001_SERVER_VERSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Type.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_TYPE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unique Name.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_UNIQUE_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_UNIQUE_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Using &apos;%1&apos; sec to display.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_DISPLAY_TIME() As String
            Get
                Return ResourceManager.GetString("Z00002_DISPLAY_TIME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Using &apos;%1&apos; sec to execute.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_EXECUTION_TIME() As String
            Get
                Return ResourceManager.GetString("Z00002_EXECUTION_TIME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Using &apos;%1&apos; sec to parse.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_PARSE_TIME() As String
            Get
                Return ResourceManager.GetString("Z00002_PARSE_TIME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Using &apos;%1&apos; sec to prepare.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_PREPARE_TIME() As String
            Get
                Return ResourceManager.GetString("Z00002_PREPARE_TIME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Using &apos;%1&apos; sec to prepare data.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_PREPARE_TIME_DATA() As String
            Get
                Return ResourceManager.GetString("Z00002_PREPARE_TIME_DATA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Data from &apos;%1&apos;.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_SOURCE() As String
            Get
                Return ResourceManager.GetString("Z00002_SOURCE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local Measure.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_LOCAL_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z00003_LOCAL_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local Measure 1.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_LOCAL_MEASURE_1() As String
            Get
                Return ResourceManager.GetString("Z00003_LOCAL_MEASURE_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local Measure 2.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_LOCAL_MEASURE_2() As String
            Get
                Return ResourceManager.GetString("Z00003_LOCAL_MEASURE_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local Measure 3.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_LOCAL_MEASURE_3() As String
            Get
                Return ResourceManager.GetString("Z00003_LOCAL_MEASURE_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local Measure 4.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_LOCAL_MEASURE_4() As String
            Get
                Return ResourceManager.GetString("Z00003_LOCAL_MEASURE_4", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Objects Number.
        '''</summary>
        Friend Shared ReadOnly Property Z00004_OBJECTS_NUMBER() As String
            Get
                Return ResourceManager.GetString("Z00004_OBJECTS_NUMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Query.
        '''</summary>
        Friend Shared ReadOnly Property Z00004_Query() As String
            Get
                Return ResourceManager.GetString("Z00004_Query", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Query &apos;%1&apos;.
        '''</summary>
        Friend Shared ReadOnly Property Z00004_Query_with_name() As String
            Get
                Return ResourceManager.GetString("Z00004_Query_with_name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Query &apos;%1&apos; already exist.
        '''</summary>
        Friend Shared ReadOnly Property Z00004_Query_with_name_already_exist() As String
            Get
                Return ResourceManager.GetString("Z00004_Query_with_name_already_exist", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Query &apos;%1&apos; not exist.
        '''</summary>
        Friend Shared ReadOnly Property Z00004_Query_with_name_not_exist() As String
            Get
                Return ResourceManager.GetString("Z00004_Query_with_name_not_exist", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
